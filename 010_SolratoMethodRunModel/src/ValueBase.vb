' Abstract base for the model's value types. It holds whether a value is currently undefined and
' whether undefined is allowed, and leaves checking and XML persistence to subclasses. New
' instances start undefined with undefined not allowed. The flags have protected setters, while
' SetValueAsUndefined and SetAllowUndefined are public so that owning objects can set them.
' Subclasses share the valueItem and value element names and the AppendAttribute helper.
Option Strict On
Option Explicit On 

''' <summary>
''' A class to hold common methods of classes inheriting ValueBase
''' </summary>
Public MustInherit Class ValueBase

#Region "Constants"

    Protected Const MY_VALUE_SECTION_ELEMENT_NAME As String = "valueItem"
    Protected Const MY_VALUE_ELEMENT_NAME As String = "value"

#End Region

#Region "Declaration of Variables"

    Private _isUndefined As Boolean
    Private _allowUndefined As Boolean

#End Region

#Region "Methods"

    Public MustOverride Function ToString() As String
    Public MustOverride Function BasicValueCheck(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
    ''' <summary>
    ''' This form checks a candidate value; the overload below checks the stored value.
    ''' </summary>
    Public MustOverride Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
    Public MustOverride Function Verify(ByVal message As System.Text.StringBuilder) As Boolean

    Public MustOverride Sub Save(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
    Public MustOverride Sub Load(ByVal node As System.Xml.XmlNode, ByVal version As String)

    Public Property IsUndefined() As Boolean
        Get
            Return _isUndefined
        End Get
        Protected Set(ByVal Value As Boolean)
            _isUndefined = Value
        End Set
    End Property

    Public Property AllowUndefined() As Boolean
        Get
            Return _allowUndefined
        End Get
        Protected Set(ByVal Value As Boolean)
            _allowUndefined = Value
        End Set
    End Property

    ''' <remarks>
    ''' To make it possible to clear the content of the value a "flag" is set 
    ''' to indicate that there is no "real" value 
    ''' </remarks>
    Public Sub SetValueAsUndefined()
        ' Only the flag changes; subclass data stays in place, and subclass getters such as
        ' StringValue.Value hide it.
        _isUndefined = True
    End Sub

    ''' <summary>
    ''' Unlike the protected setter of AllowUndefined, this is public, so RunSettings and SystemData
    ''' can configure an existing value object.
    ''' </summary>
    Public Sub SetAllowUndefined(ByVal allowUndef As Boolean)
        _allowUndefined = allowUndef
    End Sub

    Protected Shared Sub AppendAttribute(ByVal document As System.Xml.XmlDocument, ByVal workElement As System.Xml.XmlElement, ByVal attributeName As String, ByVal value As String)
        Dim attribute As System.Xml.XmlAttribute

        attribute = document.CreateAttribute(attributeName)
        attribute.Value = value
        workElement.Attributes.Append(attribute)
    End Sub

    Protected Sub New()
        ' AllowUndefined keeps its default of False.
        _isUndefined = True
    End Sub

#End Region

End Class
