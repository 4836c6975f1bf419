' Wraps a single Boolean as a ValueBase that can be checked, saved and loaded. Parse accepts
' True/False, 1/0 and Yes/No in any case; BasicValueCheck and Verify(value) use it to test
' candidate input. Save writes the value as "True" or "False" inside a section element, and Load
' reads it back. Load accepts only those exact spellings, so it is stricter than Parse.
Imports System.Text
Imports Solrato.MessageManagement


Public Class BooleanValue
	Inherits ValueBase

	' Member variables
	Private _value As Boolean

	' empty constructor for the serialization feature
	Public Sub New()

	End Sub
	''' <summary>
	''' A Boolean always holds a value, so this constructor forbids the undefined state; the empty
	''' constructor leaves these flags at the base defaults.
	''' </summary>
	Public Sub New(ByVal Value As Boolean)
		_value = Value
		' A boolean value can not be undefined.
		AllowUndefined = False
		IsUndefined = False
	End Sub

	Public Property Value() As Boolean
		Get
			Return _value
		End Get
		Set(ByVal value As Boolean)
			_value = value
		End Set
	End Property

	''' <summary>
	''' Any conversion failure, from CStr or from Parse, is caught and turned into a message plus
	''' False; for example "yes" passes and "maybe" fails.
	''' </summary>
	Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As Text.StringBuilder) As Boolean
		Try
			Parse(CStr(value))
		Catch ex As Exception
			message.Append(MessageManager.Instance.GetMessageText("booleanValueMessages", "invalidType"))
			Return False
		End Try
		Return True
	End Function


	Public Overloads Overrides Function Verify(ByVal value As Object, ByVal Message As Text.StringBuilder) As Boolean
		If Not BasicValueCheck(value, Message) Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' The stored Boolean is always valid, so this check always passes.
	''' </summary>
	Public Overloads Overrides Function Verify(ByVal message As Text.StringBuilder) As Boolean
		Return True
	End Function

	Public Overrides Function ToString() As String

		If _value Then
			Return "True"
		Else
			Return "False"
		End If
	End Function

	Public Shared Function Parse(ByVal value As String) As Boolean

		' The comparisons ignore case, so "TRUE", "1" and "no" all parse; Nothing or any other
		' text matches neither group and throws ModelException.
		If (String.Compare("True", value, True) = 0 Or String.Compare("1", value, True) = 0 Or String.Compare("Yes", value, True) = 0) Then
			Return True
		ElseIf (String.Compare("False", value, True) = 0 Or String.Compare("0", value, True) = 0 Or String.Compare("No", value, True) = 0) Then
			Return False
		Else
			Throw New ModelException("Conversion error: " & value & " cannot be converted to a boolean value.")
		End If
	End Function

	Public Overrides Sub Save(ByVal method As Xml.XmlDocument, ByVal node As Xml.XmlNode)

		Dim nd As Xml.XmlElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
		node.AppendChild(nd)

		Dim valueNode As Xml.XmlElement
		valueNode = method.CreateElement(MY_VALUE_ELEMENT_NAME)
		If _value Then
			valueNode.InnerText = "True"
		Else
			valueNode.InnerText = "False"
		End If
		nd.AppendChild(valueNode)
	End Sub

	''' <summary>
	''' Throws ModelException if the section or value element is missing. The comparisons are
	''' case-sensitive, so a file containing "true" or "1" fails to load even though Parse would
	''' accept it.
	''' </summary>
	Public Overrides Sub Load(ByVal node As Xml.XmlNode, ByVal version As String)
		Dim valueItemNode As Xml.XmlNode = node.SelectSingleNode(MY_VALUE_SECTION_ELEMENT_NAME)
		If valueItemNode Is Nothing Then
			Throw New ModelException("Boolean 'valueItem' section not found.")
		End If

		Dim valueNode As Xml.XmlNode = valueItemNode.SelectSingleNode(MY_VALUE_ELEMENT_NAME)
		If valueNode Is Nothing Then
			Throw New ModelException("Boolean 'value' section not found.")
		End If

		If valueNode.InnerText.Equals("True") Then
			Value = True
		ElseIf valueNode.InnerText.Equals("False") Then
			Value = False
		Else
			Throw New ModelException("Unknown boolean value setting: " + valueNode.InnerText)
		End If
	End Sub
End Class
