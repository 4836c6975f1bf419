' Holds a single trimmed string that may be marked undefined, and validates strings against a
' regular expression. The pattern's trailing {min,max}$ bound is also parsed into explicit length
' limits. Each constructor assigns through the Value setter, stores the pattern, then calls
' SetMinMaxLength, which must come after the pattern because it reads it. BasicValueCheck tests a
' raw candidate object and VerifyValue a trimmed string; Verify chains them, and both write
' length, missing-value or invalid-character messages into the caller's StringBuilder. Save writes
' the value with an undefined flag plus the pattern, while Load restores only the value.
Option Strict On
Option Explicit On
Imports System.Xml
Imports System.Text.RegularExpressions

Imports Solrato.MessageManagement

Public Class StringValue
    Inherits ValueBase
#Region "Constants"

    ''' <summary>
    ''' Accepts 1 to 20 characters drawn from digits, ASCII letters, a few accented letters, the
    ''' listed symbols and space; SetMinMaxLength reads the {1,20}$ tail as minimum 1 and maximum
    ''' 20.
    ''' </summary>
    Public Const DEFAULT_REGEX_PATTERN As String = "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$"
    Private Const _UNDEFINED_ATTRIBUTE As String = "IsUndefined"
    Private Const _REGEX_ELEMENT_NAME As String = "regexPattern"

#End Region

#Region "Declaration of Variables"

    Private _value As String
    Private _regExPattern As String
    ''' <summary>
    ''' Length limits parsed from _regExPattern; they are 0 and Integer.MaxValue when the pattern
    ''' has no {m,n}$ tail.
    ''' </summary>
    Private _minLength As Integer
    Private _maxLength As Integer


#End Region

#Region "Properties"

    Public Property Value() As String
        Get
            ' An undefined value reads as Nothing even though _value may still hold an earlier
            ' string.
            If MyBase.IsUndefined Then
                Return Nothing
            Else
                Return _value
            End If
        End Get
        Set(ByVal Value As String)
            ' OrElse binds looser than And, so Nothing is always undefined, while a blank string
            ' becomes undefined only when AllowUndefined is set; otherwise "   " is stored as a
            ' defined empty string, and "  ab " is stored as "ab".
            If Value Is Nothing OrElse MyBase.AllowUndefined And (String.IsNullOrEmpty(Value.Trim)) Then
                MyBase.SetValueAsUndefined()
            Else
                _value = Value.Trim
                MyBase.IsUndefined = False
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub New()
        ' Assigning through the setter makes a new instance start undefined via
        ' SetValueAsUndefined.
        Value = Nothing
        _regExPattern = DEFAULT_REGEX_PATTERN
        SetMinMaxLength()
    End Sub

    Public Sub New(ByVal RegExPattern As String)
        Value = Nothing
        _regExPattern = RegExPattern
        SetMinMaxLength()
    End Sub

    Public Sub New(ByVal val As String, ByVal RegExPattern As String)
        Value = val
        _regExPattern = RegExPattern
        SetMinMaxLength()
    End Sub

    Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As System.Text.StringBuilder) As Boolean
        Dim stringValue As String
        Dim retVal As Boolean
        Dim length As Integer

        Try
            ' TypeOf Nothing Is String is False, so a Nothing candidate falls through to the
            ' ElseIf branches below.
            If TypeOf value Is String Then
                stringValue = CType(value, String)
                If MyBase.AllowUndefined AndAlso Not value Is Nothing AndAlso stringValue.Equals(String.Empty) Then
                    Return True
                End If
                ' Unlike VerifyValue, no trimming happens here, so surrounding spaces are matched
                ' against the pattern as given.
                retVal = Regex.IsMatch(stringValue, _regExPattern)
                If Not retVal Then
                    length = stringValue.Length
                    ' Length is measured only after the regex fails, to choose the message. With
                    ' the default pattern and undefined values not allowed, "" has length 0 below
                    ' minimum 1 and reports tooShort; "abc!" is within 1..20 and reports the
                    ' invalid character "!".
                    If length < _minLength Then
                        message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "tooShort", New String() {stringValue, _minLength.ToString()}))
                        Return False
                    ElseIf length > _maxLength Then
                        message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "tooLong", New String() {stringValue, _maxLength.ToString()}))
                        Return False
                    End If

                    ' An empty string reaches this branch only when the minimum is 0, that is when
                    ' the pattern has no parsed bound.
                    If CType(value, String).Length = 0 Then
                        message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "valueMissing"))
                    Else
                        Dim invalidChars As String
                        invalidChars = GetInvalidChars(stringValue)
                        message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "invalidCharacters", New String() {stringValue, invalidChars}))
                    End If
                End If
                Return retVal
            ElseIf value Is Nothing And Not MyBase.AllowUndefined Then
                message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "valueMissing"))
                Return False
            ElseIf value Is Nothing And MyBase.AllowUndefined Then
                Return True
            Else
                message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "invalidType"))
                Return False
            End If
        Catch ex As Exception
            ' Errors such as an ArgumentException from an invalid pattern become a message taken
            ' from ex.Message and a False result.
            message.Append(ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
        If BasicValueCheck(value, Message) Then
            ' BasicValueCheck has already ensured the candidate is a String or an allowed Nothing
            ' before CStr is applied.
            If Not VerifyValue(CStr(value), Message) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Overrides Function Verify(ByVal message As System.Text.StringBuilder) As Boolean
        ' Reads the Value property, so an undefined value arrives as Nothing and passes only when
        ' AllowUndefined is set.
        If Not VerifyValue(Value, message) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the current value in a String format.
    ''' </summary>
    ''' <returns>String representation of the value</returns>
    Public Overrides Function ToString() As String
        ' Returns the field directly, bypassing the IsUndefined test in the Value getter.
        Return _value
    End Function

    ''' <summary>
    ''' Saves the string value stored by current instance in xml-format
    ''' </summary>
    ''' <param name="method">XmlDocument to which current object should be saved. (out)</param>
    ''' <param name="node">XmlNode to which current object should be saved. (in/out)</param>
    Public Overrides Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim myElement As XmlElement
        Dim workElement As XmlElement

        myElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
        node.AppendChild(myElement)
        workElement = myElement
        myElement = method.CreateElement(MY_VALUE_ELEMENT_NAME)
        ' The IsUndefined attribute lets Load tell an undefined value from an empty string;
        ' undefined values get empty text.
        If MyBase.IsUndefined Then
            AppendAttribute(method, myElement, _UNDEFINED_ATTRIBUTE, "True")
            myElement.InnerText = ""
        Else
            AppendAttribute(method, myElement, _UNDEFINED_ATTRIBUTE, "False")
            myElement.InnerText = Value
        End If
        workElement.AppendChild(myElement)

        ' The pattern is saved beside the value element, but Load reads only the value, so a
        ' loaded instance keeps the pattern it was constructed with.
        myElement = method.CreateElement(_REGEX_ELEMENT_NAME)
        myElement.InnerText = _regExPattern
        workElement.AppendChild(myElement)

    End Sub

    ''' <summary>
    ''' Loads a string value from an xml node and stores it in current instance.
    ''' </summary>
    ''' <param name="node">XmlNode containing the string value that should be loaded. (in)</param>
    Public Overrides Sub Load(ByVal node As XmlNode, ByVal version As String)

        Dim myNode As XmlNode
        Dim dataNode As XmlNode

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

        ' The attribute is compared to "True" case-sensitively; a missing or different attribute
        ' sends the element text through the setter, which trims it.
        If Not dataNode.Attributes(_UNDEFINED_ATTRIBUTE) Is Nothing AndAlso dataNode.Attributes(_UNDEFINED_ATTRIBUTE).Value.Equals("True") Then
            Value = Nothing
        Else
            Value = dataNode.InnerText
        End If

    End Sub

#End Region

#Region "Private Methods"

    Private Sub SetMinMaxLength()
        Const _PATTERN_WITH_LEN_RESTRICTIONS As String = "\{\d+,\d+\}\$"
        Dim values As String()
        Dim minLen As Integer = 0
        Dim maxLen As Integer = Integer.MaxValue

        Try
            ' For "{1,20}$", Remove(0,1) gives "1,20}$", dropping the last two characters gives
            ' "1,20", and the split yields 1 and 20; a tail such as "{5,}$" does not match and
            ' leaves the defaults.
            If Regex.IsMatch(_regExPattern, _PATTERN_WITH_LEN_RESTRICTIONS) Then
                Dim match As Match = Regex.Match(_regExPattern, _PATTERN_WITH_LEN_RESTRICTIONS)
                If match.Length > 0 Then
                    Dim pattern As String = match.Value.Remove(0, 1)
                    values = pattern.Remove(pattern.Length - 2, 2).Split(","c)
                    If values.Length = 2 Then
                        minLen = Integer.Parse(values(0))
                        maxLen = Integer.Parse(values(1))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Integer.Parse overflowing on a very long digit run lands here and restores unbounded
            ' limits.
            minLen = 0
            maxLen = Integer.MaxValue
        End Try
        _minLength = minLen
        _maxLength = maxLen
    End Sub

    Private Function VerifyValue(ByVal value As String, ByVal message As System.Text.StringBuilder) As Boolean
        Dim retVal As Boolean
        Dim length As Integer

        ' For strings, = Nothing is also true for "", so an empty string is handled as missing and
        ' never tested against the pattern.
        If value = Nothing And MyBase.AllowUndefined Then
            Return True
        ElseIf value = Nothing And Not MyBase.AllowUndefined Then
            message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "valueMissing"))
            Return False
        End If

        ' Trimming before measuring means "  ab  " counts as length 2.
        value = value.Trim()
        length = value.Length
        If length < _minLength Then
            message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "tooShort", New String() {value, _minLength.ToString()}))
            Return False
        ElseIf length > _maxLength Then
            message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "tooLong", New String() {value, _maxLength.ToString()}))
            Return False
        End If

        retVal = Regex.IsMatch(value, _regExPattern)
        If Not retVal Then
            Dim invalidChars As String
            invalidChars = GetInvalidChars(value)
            message.Append(MessageManager.Instance.GetMessageText("stringValueMessages", "invalidCharacters", New String() {value, invalidChars}))
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns a string containing the invalid characters in the supplied value.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Private Function GetInvalidChars(ByVal value As String) As String
        ' Tests each character alone against the pattern, with a trailing {min,max}$ bound
        ' set to one character, and lists each rejected character once. For example, "a!b!"
        ' under the default pattern gives "!".
        Dim retVal As New System.Text.StringBuilder
        ' In a replacement string $$ yields a literal $, so the tail becomes {1,1}$; a pattern
        ' without such a tail is used unchanged for each character.
        Dim charPattern As String = Regex.Replace(_regExPattern, "\{\d+,\d+\}\$", "{1,1}$$")
        For i As Integer = 0 To value.Length - 1
            If Not Regex.IsMatch(CStr(value.Chars(i)), charPattern) AndAlso
            retVal.ToString.IndexOf(value.Chars(i)) = -1 Then
                retVal.Append(value.Chars(i))
            End If
        Next
        Return retVal.ToString()
    End Function

#End Region

End Class
