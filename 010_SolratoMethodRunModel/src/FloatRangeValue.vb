#Region " Imports "

Imports System.Xml

Imports Solrato.MessageManagement

#End Region


#Region " FloatRangeValue "


''' <summary> Class implementing a Double value and range of valid values. </summary>
Public Class FloatRangeValue
    Inherits ValueBase

    ' --- constants ---
    Private Const SECTION As String = "floatRangeValueMessages"

#Region " Class constants "
    Private Const _UNDEFINED_ATTRIBUTE As String = "IsUndefined"
    Private Const _MIN_ELEMENT_NAME As String = "min"
    Private Const _MAX_ELEMENT_NAME As String = "max"

    ''' <summary>
    ''' These tokens are written instead of numbers when Min is Double.MinValue or Max is
    ''' Double.MaxValue. They mark the open ends of the range.
    ''' </summary>
    Private Const _DOUBLE_MIN_ATTRIBUTE_NAME As String = "double.min"
    Private Const _DOUBLE_MAX_ATTRIBUTE_NAME As String = "double.max"
#End Region

    ' --- private variables ---
    Private _value As Double
    Private _min As Double
    Private _max As Double

    ' --- properties ---
    Public Property Value() As Double
        Get
            ' NaN is the undefined marker. The getter returns NaN while undefined, and assigning
            ' NaN marks the value as undefined, so NaN can never be stored as a real value.
            If Me.IsUndefined Then Return Double.NaN
            Return _value
        End Get
        Set(ByVal Value As Double)
            If Double.IsNaN(Value) Then
                Me.SetValueAsUndefined()
                Exit Property
            End If
            Me._value = Value
            MyBase.IsUndefined = False
        End Set
    End Property

    Public Property Min() As Double
        Get
            Return _min
        End Get
        Set(ByVal Value As Double)
            _min = Value
        End Set
    End Property

    Public Property Max() As Double
        Get
            Return _max
        End Get
        Set(ByVal Value As Double)
            Me._max = Value
        End Set
    End Property

    Private _messagesInitialized As Boolean
    Private _invalidTypeMessage As String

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

    ' --- constructors/destructors ---
    Public Sub New()
        MyBase.New()
        Me.Value = Double.NaN
    End Sub


    Public Sub New(ByVal val As Double)
        MyBase.New()
        Me.Value = val
    End Sub


    ''' <summary>
    ''' The range is not checked here. With the other constructors the range stays 0..0.
    ''' </summary>
    Public Sub New(ByVal val As Double, ByVal min As Double, ByVal max As Double)
        MyBase.New()
        Me.Value = val
        Me._min = min
        Me._max = max
    End Sub


    ' --- must be overridden by deriving classes ---
    ''' <summary>
    ''' Does low-level checks of input value.
    ''' </summary>
    Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As System.Text.StringBuilder) As Boolean
        ' Non-string input passes only as Nothing with AllowUndefined set, or as a boxed Double.
        ' Any other type returns False without appending a message.
        Try
            If Not TypeOf (value) Is String Then
                If value Is Nothing And AllowUndefined Then
                    Return True
                End If
                If TypeOf (value) Is Double Then
                    Return True
                Else
                    Return False
                End If
            End If
            ' An empty string passes here. VerifyValue later applies AllowUndefined to it through
            ' NaN.
            If CStr(value) Is Nothing OrElse CStr(value).Equals("") Then
                Return True
            End If

            Dim tryValue As Double

            ' NumberStyles.Float in the current culture means the decimal separator follows the
            ' user's locale. The style allows sign, decimal point and exponent, but no thousands
            ' separators.
            If Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.CurrentInfo, tryValue) Then
                Return True
            End If

            message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidType"))
            Return False

        Catch ex As Exception
            message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidType"))
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Verifies the Value
    ''' </summary>
    ''' <param name="value">is the input value that is to be verified, 
    ''' information of verification failures is reported in the StringBuilder Message.</param>
    ''' <param name="Message">contains information if value verification failed.</param>
    ''' <returns>True in case of successful verification else False.</returns>
    ''' <remarks>
    ''' A StringBuilder is passed as reference to receive verification information.
    ''' </remarks>
    Public Overrides Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean

        Dim success As Boolean = True

        Dim tryValue As Double
        If BasicValueCheck(value, Message) Then
            ' Empty input is checked as NaN, the undefined marker.
            If (CStr(value) Is Nothing OrElse CStr(value).Equals("")) Then
                success = VerifyValue(Double.NaN, Message)
            Else
                ' This parses again with the same style and culture as BasicValueCheck. The
                ' failure branch appends no message of its own.
                If Not Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.CurrentInfo, tryValue) Then
                    success = False
                Else
                    If Not VerifyValue(tryValue, Message) Then
                        success = False
                    End If
                End If
            End If

        Else
            'Invalid low level check 
            success = False
        End If
        Return success
    End Function

    ''' <summary>
    ''' Verifies the Value
    ''' </summary>
    ''' <param name="Message">contains information if value verification failed.</param>
    ''' <returns>True in case of successful verification else False.</returns>
    ''' <remarks>
    ''' A StringBuilder is passed as reference to receive verification information.
    ''' </remarks>
    Public Overrides Function Verify(ByVal message As System.Text.StringBuilder) As Boolean

        If Not VerifyValue(Value, message) Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Function ToString() As String
        If Not Me.IsUndefined Then
            Return _value.ToString
        Else
            Return ""
        End If
    End Function


    Public Overrides Sub Save(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)

        ' Add the root section
        Dim valueRootNode As System.Xml.XmlElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
        node.AppendChild(valueRootNode)
        Dim element As System.Xml.XmlElement = valueRootNode

        ' Add the elements
        element = method.CreateElement(Me.MY_VALUE_ELEMENT_NAME)
        If Me.IsUndefined Then
            AppendAttribute(method, element, _UNDEFINED_ATTRIBUTE, "True")

            element.InnerText = ""
        Else
            AppendAttribute(method, element, _UNDEFINED_ATTRIBUTE, "False")
            ' Str$ always uses a period as the decimal separator, whatever the culture. It adds a
            ' leading space for non-negative values, so 1.5 becomes " 1.5".
            element.InnerText = Str$(Me.Value)
        End If
        valueRootNode.AppendChild(element)

        ' Add the min node
        element = method.CreateElement(_MIN_ELEMENT_NAME)
        ' Double.MinValue is stored as the token double.min, and Double.MaxValue as double.max
        ' below. Load does not read min or max back.
        If Me.Min = Double.MinValue Then
            element.InnerText = _DOUBLE_MIN_ATTRIBUTE_NAME
        Else
            element.InnerText = Str$(_min)
        End If

        valueRootNode.AppendChild(element)

        ' Add the max node
        element = method.CreateElement(_MAX_ELEMENT_NAME)
        If Me.Max = Double.MaxValue Then
            element.InnerText = _DOUBLE_MAX_ATTRIBUTE_NAME
        Else
            element.InnerText = Str$(_max)
        End If

        valueRootNode.AppendChild(element)
    End Sub

    ''' <summary>
    ''' Load information from the XmlNode.
    ''' </summary>
    ''' <param name="node">is the XmlNode from which data shall be retrieved.</param>
    ''' <remarks>
    ''' The node given as parameter shall contain data for this object.
    ''' </remarks>
    Public Overrides Sub Load(ByVal node As System.Xml.XmlNode, ByVal version As System.String)

        Dim valueSection As XmlNode
        Dim valueItem As XmlNode

        ' Load the valueSection
        valueSection = node.SelectSingleNode(Me.MY_VALUE_SECTION_ELEMENT_NAME)
        If valueSection Is Nothing Then
            Throw New ModelException("String 'valueItem' section not found.")
        Else
            ' Load the value
            valueItem = valueSection.SelectSingleNode(Me.MY_VALUE_ELEMENT_NAME)
            If valueItem Is Nothing Then
                Throw New ModelException("String 'value' section not found.")
            Else
                ' If the attribute is missing or holds anything other than "True", the text is
                ' read as a number.
                If Not valueItem.Attributes(_UNDEFINED_ATTRIBUTE) Is Nothing Then
                    If valueItem.Attributes(_UNDEFINED_ATTRIBUTE).Value.Equals("True") Then
                        ' Set value to undefined
                        Me.Value = Double.NaN
                        Exit Sub
                    End If
                End If
                ' If Value is defined set it
                Me.Value = Val(valueItem.InnerText)
            End If
        End If
    End Sub

    ' --- private methods ---
    Private Sub InitMessages()
        Me._invalidTypeMessage = MessageManager.Instance.GetMessageText(SECTION, "invalidType")
        Me._messagesInitialized = True

    End Sub

    Private Overloads Function VerifyValue(ByVal value As Double, ByVal message As System.Text.StringBuilder) As Boolean
        Dim success As Boolean = True
        ' NaN passes only when AllowUndefined is set. Otherwise valueMissing is reported, with Min
        ' and Max as message parameters.
        If Double.IsNaN(value) And AllowUndefined Then
            ' Passed if Value is NaN and in case Undefined is allowed
            Return True
        Else
            If Double.IsNaN(value) And Not AllowUndefined Then
                Dim message2Parms(1) As String
                ' CStr formats Min and Max with the current culture, so the message shows the
                ' local decimal separator.
                message2Parms(0) = CStr(Min)
                message2Parms(1) = CStr(Max)

                message.Append(MessageManager.Instance.GetMessageText(SECTION, "valueMissing", message2Parms))
                Return False
            End If
        End If

        ' Both ends of the range are included. For example, Min 0.5 and Max 2.0 accept 0.5 and 2.0
        ' but reject 2.01. NaN never reaches this check.
        If value >= Me.Min And value <= Me.Max Then
            ' Valid value
        Else
            ' Invalid value passed error
            Dim message1Parms(1) As String
            message1Parms(0) = CStr(Min)
            message1Parms(1) = CStr(Max)
            message.Append(MessageManager.Instance.GetMessageText(SECTION, "invalidRange", message1Parms))
            success = False
        End If
        Return success
    End Function

End Class

#End Region
