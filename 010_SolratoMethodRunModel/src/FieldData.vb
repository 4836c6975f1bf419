' Describes one field for the user interface on top of the classifier base: its display text, the
' display texts of its owner and its purpose, and where it is visible. The constructor passes the
' descriptor and the value object to the base. It also ties the value's undefined allowance to the
' descriptor's Mandatory flag. SaveDescendant and LoadDescendant override the base's hooks to
' write and read this class's own xml elements. Visibility is stored as one of three fixed
' strings.
Imports System.Xml

Public Class FieldData
    Inherits DataClassifierBase

#Region "Constant Declarations"

Private Const _UITEXT_ELEMENT_NAME  As String = "uiText"
Private Const _UIGROUP_ELEMENT_NAME As String = "uiGroup"
Private Const _VISIBILITY_ELEMENT_NAME       As String = "visibility"
''' <summary>
''' Each FieldDataVisibility value maps to one fixed xml string. SaveDescendant and LoadDescendant
''' must use the same three strings, or saved files will no longer load.
''' </summary>
Private Const _VISIBILITY_METHOD        As String = "methodDefinition"
Private Const _VISIBILITY_RUNSETUP_READONLY  As String = "runSetupReadOnly"
Private Const _VISIBILITY_RUNSETUP      As String = "runSetup"

#End Region

#Region "Declarations"

Private _visibility As FieldDataVisibility
Private _uiText  As String
    Private _uiPurposeText As String
    Private _ownerUIText As String

#End Region

#Region "Properties"


    Public Property UiText() As String
        Get
            Return _uiText
        End Get
        Set(ByVal Value As String)
            _uiText = Value
        End Set
    End Property

Public Property Visibility() As FieldDataVisibility
Get
Return _visibility
End Get
Set(ByVal Value As FieldDataVisibility)
_visibility = Value
End Set
End Property

    Public ReadOnly Property OwnerUiText() As String
        Get
            Return _ownerUIText
        End Get
    End Property

    Public ReadOnly Property UiPurposeText() As String
        Get
            Return _uiPurposeText
        End Get
    End Property

#End Region

#Region "Constructors"

' Common constructor.
    Public Sub New(ByVal dynamicDataDesc As DynamicDataDescriptor, ByVal valueObject As ValueBase, ByVal ownerUIText As String, ByVal uiPurposeText As String)
        MyBase.New(dynamicDataDesc, valueObject)

        _ownerUIText = ownerUIText
        _uiPurposeText = uiPurposeText

        ' The value object may be absent. When it is present, a mandatory descriptor forbids
        ' undefined values and an optional descriptor permits them.
        If Not valueObject Is Nothing Then
            valueObject.SetAllowUndefined(Not dynamicDataDesc.Mandatory)
        End If

    End Sub

    Protected Overrides Sub SaveDescendant(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim elementNode As XmlElement

elementNode = method.CreateElement(_UITEXT_ELEMENT_NAME)
elementNode.InnerText = Me.UiText
node.AppendChild(elementNode)

elementNode = method.CreateElement(_UIGROUP_ELEMENT_NAME)
' The group name is taken from the descriptor, not stored in this object, so LoadDescendant reads
' back only uiText and visibility.
elementNode.InnerText = Me.DynamicDataDescriptor.GroupName
node.AppendChild(elementNode)

elementNode = method.CreateElement(_VISIBILITY_ELEMENT_NAME)
Select Case Me._visibility
Case FieldDataVisibility.MethodDefinition
	elementNode.InnerText = _VISIBILITY_METHOD
Case FieldDataVisibility.RunSetupReadOnly
	elementNode.InnerText = _VISIBILITY_RUNSETUP_READONLY
Case FieldDataVisibility.RunSetup
	elementNode.InnerText = _VISIBILITY_RUNSETUP
End Select
node.AppendChild(elementNode)

    End Sub

    Protected Overrides Sub LoadDescendant(ByVal node As XmlNode, ByVal version As String)

        Dim n As XmlNode

n = node.SelectSingleNode(_UITEXT_ELEMENT_NAME)
Me._uiText = n.InnerText

n = node.SelectSingleNode(_VISIBILITY_ELEMENT_NAME)
' The comparison is exact and case-sensitive. For example, "RunSetup" does not match runSetup, so
' it falls through to the exception.
If n.InnerText.Equals(_VISIBILITY_METHOD) Then
Me._visibility = FieldDataVisibility.MethodDefinition
ElseIf n.InnerText.Equals(_VISIBILITY_RUNSETUP_READONLY) Then
Me._visibility = FieldDataVisibility.RunSetupReadOnly
ElseIf n.InnerText.Equals(_VISIBILITY_RUNSETUP) Then
Me._visibility = FieldDataVisibility.RunSetup
Else
Throw New ModelException("Unknown visibility setting: " & n.InnerText)
        End If

    End Sub


#End Region

End Class
