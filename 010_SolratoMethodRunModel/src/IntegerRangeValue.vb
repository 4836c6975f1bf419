' Holds an Integer with an inclusive Min to Max range and an undefined state, checks raw input
' against both, and writes itself to and reads itself from XML. Integer.MinValue serves as the
' undefined marker: assigning it through Value calls SetValueAsUndefined, reading Value while
' undefined returns it, and VerifyValue treats it as missing. Verify(Object) first runs
' BasicValueCheck for type and parse checks, then VerifyValue for the undefined and range rules,
' while Verify(StringBuilder) checks only the stored Value. Error text comes from MessageManager
' under this class's section and is appended to the caller's StringBuilder.
#Region " Imports "

Imports System
Imports System.Xml
Imports System.Text
Imports System.Globalization
Imports Solrato.MessageManagement

#End Region

#Region " IntegerRangeValue "

Public Class IntegerRangeValue
    Inherits ValueBase


#Region " Class constants "

    Private Const _MIN_ELEMENT_NAME As String = "min"
    Private Const _MAX_ELEMENT_NAME As String = "max"
    Private Const SECTION As String = "integerRangeValueMessages"
    Private Const _UNDEFINED_ATTRIBUTE As String = "IsUndefined"

#End Region

#Region " Private variables "

    ''' <summary>
    ''' Raw stored number, meaningful only while the base IsUndefined flag is False, because Value
    ''' and ToString both consult that flag first.
    ''' </summary>
    Private _value As Integer
    Private _min As Integer
    Private _max As Integer

#End Region


#Region " Properties "

    Public Property Value() As Integer
        Get
            If (MyBase.IsUndefined) Then
                Return Integer.MinValue
            End If
            Return _value
        End Get
        Set(ByVal Value As Integer)
            ' Integer.MinValue cannot be stored as a real number: assigning -2147483648 marks the
            ' instance undefined, leaves _value untouched, and reads back as MinValue.
            If (Value = Integer.MinValue) Then
                Me.SetValueAsUndefined()
                Exit Property
            End If
            _value = Value
            MyBase.IsUndefined = False
        End Set
    End Property

    ''' <summary>
    ''' Min and Max are set independently, with no check that Min &lt;= Max; if Min exceeds Max,
    ''' VerifyValue rejects every defined value.
    ''' </summary>
    Public Property Min() As Integer
        Get
            Return _min
        End Get
        Set(ByVal Value As Integer)
            _min = Value
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return _max
        End Get
        Set(ByVal Value As Integer)
            _max = Value
        End Set
    End Property

#End Region


#Region " Private properties "

    Private _messagesInitialized As Boolean
    Private _invalidTypeMessage As String


    ''' <summary>
    ''' Loads the message text on first read through InitMessages, so MessageManager is not queried
    ''' at construction.
    ''' </summary>
    Private ReadOnly Property InValidTypeMessage() As String
        Get
            If _messagesInitialized = False Then InitMessages()
            Return _invalidTypeMessage
        End Get
    End Property

    Private ReadOnly Property ValueMissingMessage() As String
        Get
            If _messagesInitialized = False Then InitMessages()
            Return _invalidTypeMessage
        End Get
    End Property

#End Region


#Region " Constructors/Destructors "

    ''' <summary>
    ''' A new instance starts undefined, and Min and Max keep the Integer default of 0 until they
    ''' are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Set value to undefined
        Me.Value = Integer.MinValue
    End Sub

    Public Sub New(ByVal val As Integer)
        MyBase.New()
        Me.Value = val
    End Sub

    ''' <summary>
    ''' Value is assigned before the bounds and is not checked against them; range checking happens
    ''' only in Verify.
    ''' </summary>
    Public Sub New(ByVal val As Integer, ByVal min As Integer, ByVal max As Integer)
        MyBase.New()
        Me.Value = val
        Me._min = min
        Me._max = max
    End Sub

#End Region

#Region " Public methods "

    Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As System.Text.StringBuilder) As Boolean
        Try
            ' Non-string input passes only when it is Nothing with AllowUndefined set, or when it
            ' is a boxed Int32; a Long or a Double is refused with the valueMissing text.
            If Not TypeOf (value) Is String Then
                If value Is Nothing And AllowUndefined Then
                    Return True
                End If
                If TypeOf (value) Is Int32 Then
                    Return True
                Else
                    message.Append(MessageManager.Instance.GetMessageText(SECTION, "valueMissing"))
                    Return False
                End If
            End If

            ' Null or empty text passes here, which leaves the decision about an undefined value
            ' to VerifyValue.
            If CStr(value) Is Nothing OrElse CStr(value).Equals("") Then
                Return True
            End If

            Dim returnValue As Boolean = False

            Try

                ' Parses only to test the text and discards the result. NumberStyles.Integer
                ' allows surrounding white space and a leading sign, so " -42 " passes while "4.2"
                ' and "1,000" fail.
                Integer.Parse(CType(value, String), NumberStyles.Integer, NumberFormatInfo.CurrentInfo)
                returnValue = True
            Catch ovf As OverflowException
                Dim message1Parms(1) As String

                message1Parms(0) = CStr(Min)
                message1Parms(1) = CStr(Max)
                message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidRange", message1Parms))
                returnValue = False
            Catch el As Exception
                message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidType"))
                returnValue = False
            End Try

            Return returnValue
        Catch ex As Exception
            message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidType"))
            Return False
        End Try

    End Function

    Public Overrides Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
        Dim success As Boolean = True

        ' BasicValueCheck has already appended any message it needs, so the Else branch adds none.
        If BasicValueCheck(value, Message) Then
            ' Empty input is passed on as Integer.MinValue, which VerifyValue then treats as
            ' undefined.
            If (CStr(value) Is Nothing OrElse CStr(value).Equals("")) Then
                success = VerifyValue(Integer.MinValue, Message)
            Else
                ' A boxed Int32 is turned into text by CStr and parsed back, so 7 becomes "7" and
                ' then 7 again.
                Dim i As Integer = Integer.Parse(CStr(value))
                If Not VerifyValue(i, Message) Then
                    success = False
                End If
            End If
        Else
            'Invalid low level check 
            success = False
        End If
        Return success
    End Function

    Public Overrides Function Verify(ByVal message As System.Text.StringBuilder) As Boolean

        ' Checks the stored value, so an undefined instance supplies Integer.MinValue and passes
        ' or fails on AllowUndefined alone.
        If Not VerifyValue(Value, message) Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Function ToString() As String
        ' An undefined value prints as an empty string, the same text that Verify(Object) treats
        ' as undefined.
        If Not Me.IsUndefined Then
            Return Me._value.ToString
        Else
            Return ""
        End If
    End Function

#End Region

#Region " Protected methods "
    ''' <summary>
    ''' Writes a value section containing the value element with an IsUndefined attribute, followed
    ''' by min and max elements. Str puts a leading space before non-negative numbers, so 5 is saved
    ''' as " 5", and Integer.Parse in Load accepts that leading white space.
    ''' </summary>
    Public Overrides Sub Save(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        ' Add the root section
        Dim valueRootNode As System.Xml.XmlElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
        node.AppendChild(valueRootNode)
        Dim element As System.Xml.XmlElement = valueRootNode

        ' Add the elements
        element = method.CreateElement(Me.MY_VALUE_ELEMENT_NAME)

        If Me.IsUndefined() Then
            AppendAttribute(method, element, _UNDEFINED_ATTRIBUTE, "True")
            element.InnerText = ""
        Else
            AppendAttribute(method, element, _UNDEFINED_ATTRIBUTE, "False")
            element.InnerText = Str(Me.Value)
        End If
        valueRootNode.AppendChild(element)

        ' Add the min node
        element = method.CreateElement(_MIN_ELEMENT_NAME)
        element.InnerText = Str(Me._min)
        valueRootNode.AppendChild(element)

        ' Add the max node
        element = method.CreateElement(_MAX_ELEMENT_NAME)
        element.InnerText = Str(Me._max)
        valueRootNode.AppendChild(element)
    End Sub

    Public Overrides Sub Load(ByVal node As System.Xml.XmlNode, ByVal version As System.String)
        Dim valueItem As XmlNode
        Dim valueNode As XmlNode

        valueItem = node.SelectSingleNode(Me.MY_VALUE_SECTION_ELEMENT_NAME)
        If valueItem Is Nothing Then
            Throw New ModelException("String 'valueItem' section not found.")
        Else
            valueNode = valueItem.SelectSingleNode(Me.MY_VALUE_ELEMENT_NAME)
            If valueNode Is Nothing Then
                Throw New ModelException("String 'value' section not found.")
            Else
                ' A missing attribute counts as defined, so the inner text must then parse as an
                ' Integer; empty or non-numeric text makes Integer.Parse throw.
                If valueNode.Attributes(_UNDEFINED_ATTRIBUTE) IsNot Nothing AndAlso valueNode.Attributes(_UNDEFINED_ATTRIBUTE).Value.Equals("True") Then
                    Me.Value = Integer.MinValue
                Else
                    Me.Value = Integer.Parse(valueNode.InnerText)
                End If
            End If
        End If
    End Sub

#End Region


#Region " Private methods "

    Private Overloads Sub InitMessages()
        Me._invalidTypeMessage = MessageManager.Instance.GetMessageText(SECTION, "invalidType")
        Me._messagesInitialized = True

    End Sub

    ''' <summary>
    ''' Rules apply in order: MinValue passes when AllowUndefined is set, MinValue fails with
    ''' valueMissing when it is not, and otherwise the inclusive range decides. For example, with
    ''' Min 1 and Max 10, both 1 and 10 pass, while 11 fails with invalidRange listing 1 and 10.
    ''' </summary>
    Private Function VerifyValue(ByVal value As Integer, ByVal message As System.Text.StringBuilder) As Boolean
        Dim success As Boolean = True

        If value = Integer.MinValue And AllowUndefined = True Then
            Return True
        End If

        If value = Integer.MinValue And AllowUndefined = False Then
            message.Append(MessageManager.Instance.GetMessageText(SECTION, "valueMissing"))
            Return False
        End If

        If value >= Me.Min And value <= Me.Max Then
            'Valid value
        Else
            'Invalid value passed
            Dim message1Parms(1) As String

            message1Parms(0) = CStr(Min)
            message1Parms(1) = CStr(Max)
            message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidRange", message1Parms))
            success = False
        End If
        Return success
    End Function

#End Region

End Class

#End Region
