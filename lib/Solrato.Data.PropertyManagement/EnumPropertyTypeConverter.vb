Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Converts an enum property to and from the names of its members. A text that names no member
''' converts to the member marked with AnyStringAttribute, where the enum has one.
''' </summary>
Public Class EnumPropertyTypeConverter
    Inherits EnumConverter

    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        Dim text As String = TryCast(value, String)
        If text IsNot Nothing Then
            For Each name As String In [Enum].GetNames(EnumType)
                If String.Equals(name, text.Trim(), StringComparison.OrdinalIgnoreCase) Then Return [Enum].Parse(EnumType, name)
            Next
            For Each field As Reflection.FieldInfo In EnumType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                If field.IsDefined(GetType(AnyStringAttribute), False) Then Return field.GetValue(Nothing)
            Next
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class
