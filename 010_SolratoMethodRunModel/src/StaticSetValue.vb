' Holds one string chosen from a fixed list of allowed values and checks candidate values against
' that list. The list is supplied at construction. Values assigned through Value, the two-argument
' constructor or Load are tested with IndexOf before they are stored. Verify chains
' BasicValueCheck and VerifyValue, which write their messages into the caller's StringBuilder.
' Save and Load round-trip the current value through a section element holding a single value
' element.
Option Strict On
Option Explicit On

Imports System.Xml
Imports Solrato.MessageManagement

''' <summary>
'''   Represents a static set value
''' </summary>
''' <remarks>
''' </remarks>
Public Class StaticSetValue
    Inherits ValueBase

#Region "Constants"

#End Region

#Region "Declaration of Variables"

    ''' <summary>
    ''' Set only by the constructors and searched by every membership test in the class, so it must
    ''' not be Nothing.
    ''' </summary>
    Private _availableValues As Util.KeyValueList
    Private _currentValue As String

#End Region

#Region "Properties"

    Public ReadOnly Property AvailableValues() As Util.KeyValueList
        Get
            Return _availableValues
        End Get
    End Property

    Public Property Value() As String
        Get
            Return _currentValue
        End Get
        Set(ByVal Value As String)
            ' Rejects any value that IndexOf cannot find, using a plain Exception rather than the
            ' ModelException the two-argument constructor throws.
            If _availableValues.IndexOf(Value) = -1 Then Throw New Exception("Value does not exist in the list of available values")
            _currentValue = Value
        End Set
    End Property

#End Region

#Region "Methods"

    Private Shared Sub SetAllowUndefined(ByVal allowUndef As Boolean)

    End Sub

    ''' <summary>
    ''' Starts with an empty current value that is not checked against the list, and marks the value
    ''' as neither undefined nor allowed to be undefined.
    ''' </summary>
    Public Sub New(ByVal AvailableValues As Util.KeyValueList)
        _availableValues = AvailableValues
        _currentValue = ""
        MyBase.AllowUndefined = False
        MyBase.IsUndefined = False
    End Sub

    ''' <summary>
    ''' The list is stored before the check so IndexOf has something to search; an absent value
    ''' throws ModelException and no instance results.
    ''' </summary>
    Public Sub New(ByVal Value As String, ByVal AvailableValues As Util.KeyValueList)
        _availableValues = AvailableValues
        If _availableValues.IndexOf(Value) = -1 Then Throw New ModelException("Value does not exist in the list of available values")
        _currentValue = Value
    End Sub

    ''' <summary>
    ''' Only a failed CStr conversion writes a message here; a string that is simply not in the list
    ''' returns False silently.
    ''' </summary>
    Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As System.Text.StringBuilder) As Boolean
        Dim myStringValue As String
        Dim retVal As Boolean

        Try
            myStringValue = CStr(value)

            retVal = _availableValues.Contains(myStringValue)
        Catch ex As Exception
            message.Append(MessageManager.Instance.GetMessageText("staticSetValueMessages", "invalidType"))
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' The candidate must pass BasicValueCheck before VerifyValue sees it; either failure makes the
    ''' result False.
    ''' </summary>
    Public Overrides Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
        If BasicValueCheck(value, Message) Then
            If VerifyValue(CStr(value), Message) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks the stored value rather than a candidate; after the one-argument constructor that is
    ''' the empty string, which passes only if the list holds it.
    ''' </summary>
    Public Overrides Function Verify(ByVal message As System.Text.StringBuilder) As Boolean
        If Not VerifyValue(_currentValue, message) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function ToString() As String
        Return _currentValue
    End Function

    ''' <summary>
    ''' Saves the object stored by current instance in xml-format
    ''' </summary>
    ''' <param name="method">XmlDocument to which current object should be saved. (out)</param>
    ''' <param name="node">XmlNode to which current object should be saved. (in/out)</param>
    Public Overrides Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim myElement As XmlElement
        Dim workElement As XmlElement

        ' Load expects this same nesting: a section element under node, with one value element
        ' inside carrying the current value as text.
        myElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
        node.AppendChild(myElement)
        workElement = myElement
        myElement = method.CreateElement(MY_VALUE_ELEMENT_NAME)
        myElement.InnerText = _currentValue
        workElement.AppendChild(myElement)

    End Sub

    ''' <summary>
    ''' Loads an object from an xml node and stores it in current instance.
    ''' </summary>
    ''' <param name="node">XmlNode containing the object that should be loaded (in)</param>
    Public Overrides Sub Load(ByVal node As XmlNode, ByVal version As String)
        Dim myNode As XmlNode
        Dim dataNode As XmlNode

        ' version is ignored; a missing section or value element throws ModelException.
        myNode = node.SelectSingleNode(MY_VALUE_SECTION_ELEMENT_NAME)
        If Not myNode Is Nothing Then
        Else
            Throw New ModelException("String 'valueItem' section not found.")
        End If

        dataNode = myNode.SelectSingleNode(MY_VALUE_ELEMENT_NAME)
        If Not dataNode Is Nothing Then
        Else
            Throw New ModelException("String 'value' section not found.")
        End If

        ' A stored value that is not in the list is ignored, leaving the current value unchanged
        ' instead of letting the Value setter throw.
        If _availableValues.IndexOf(dataNode.InnerText) <> -1 Then
            Value = dataNode.InnerText
        End If

    End Sub

#End Region

#Region "Private Methods"

    Private Function VerifyValue(ByVal value As String, ByVal message As System.Text.StringBuilder) As Boolean
        If _availableValues.IndexOf(value) = -1 Then
            message.Append(MessageManager.Instance.GetMessageText("staticSetValueMessages", "invalidValue", New String() {value}))
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Event Handlers"


#End Region

End Class
