Imports System.Text
Imports System.Xml


''' <summary>
''' This holds a position as plain text. Validation accepts any value, and saving writes the
''' text unchanged.
''' </summary>
Public Class PositionValue
    Inherits ValueBase



#Region " Private Members "
    Private _position As String
    Private Const _positionRegExPattern As String = ""
#End Region ' Private Members

#Region " Public Properties "

    Public Overloads Property Value() As String
        Get
            Return _position
        End Get
        Set(ByVal Value As String)
            '
            ' Added the set property because when we read a file from any version earlier than 1.4, the position will be corrected on the fly.
            ' If the file being read is version 1.4 or later, then the position will be correctly read.
            '
            _position = Value
        End Set
    End Property

#End Region ' Public Properties

#Region " PositionValue Constructors "

    Public Sub New()
        'should be first statement.
        MyBase.New()
        ' This starts as an empty string rather than Nothing, so ToString and Save always have
        ' text to use.
        _position = ""
    End Sub

    Public Sub New(ByVal position As String)
        MyBase.New()

        _position = position

    End Sub

#End Region ' PositionValue Constructors

#Region " Public Methods "

    ''' <summary>
    ''' Any value passes, because no position format is checked here.
    ''' </summary>
    Public Overrides Function BasicValueCheck(ByVal value As Object, ByVal message As StringBuilder) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function Verify(ByVal value As Object, ByVal Message As System.Text.StringBuilder) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function Verify(ByVal message As System.Text.StringBuilder) As Boolean
        Return True
    End Function


    Public Overrides Function ToString() As String
        Return _position
    End Function

#End Region ' Public Methods

#Region " Xml Functions "
    ''' <summary>
    ''' Load reads back this same nesting, a value element inside a section element. The two
    ''' must change together.
    ''' </summary>
    Public Overrides Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim xml As XmlElement = method.CreateElement(MY_VALUE_SECTION_ELEMENT_NAME)
        node.AppendChild(xml)
        Dim xmlSection As XmlElement = xml

        xml = method.CreateElement(MY_VALUE_ELEMENT_NAME)
        xml.InnerText = Me.Value
        xmlSection.AppendChild(xml)

    End Sub

    ''' <summary>
    ''' This throws ModelException when either element is missing. An empty value element gives
    ''' an empty position.
    ''' </summary>
    Public Overrides Sub Load(ByVal node As XmlNode, ByVal version As String)
        Dim xmlValueItem As XmlNode
        Dim xmlValue As XmlNode

        'Load the item section
        xmlValueItem = node.SelectSingleNode(MY_VALUE_SECTION_ELEMENT_NAME)
        If xmlValueItem Is Nothing Then
            Throw New ModelException("String 'valueItem' section not found.")
        End If

        '<value>PositionFieldValue</value>

        xmlValue = xmlValueItem.SelectSingleNode(MY_VALUE_ELEMENT_NAME)
        If xmlValue Is Nothing Then
            Throw New ModelException("String 'value' section not found.")
        End If
        Me.Value = xmlValue.InnerText
    End Sub


#End Region

End Class
