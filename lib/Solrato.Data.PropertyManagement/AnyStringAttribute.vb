''' <summary>
''' Marks the enum member that EnumPropertyTypeConverter gives for a text that names no member.
''' </summary>
<AttributeUsage(AttributeTargets.Field)> _
Public NotInheritable Class AnyStringAttribute
    Inherits Attribute
End Class
