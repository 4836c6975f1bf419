Imports System
Imports System.Xml


''' <summary>
''' Hands out ids of the form prefix_number, counting up from a start number. The counter is
''' saved as seed, so numbering continues after a reload.
''' </summary>
Friend Class IdGenerator

    ''' <summary>
    ''' The prefix to show before each id
    ''' </summary>
    Private _prefix As String

    ''' <summary>
    ''' The next number to use for an id
    ''' </summary>
    Private _nextNumberToUse As Long

#Region " Class constants "
    Private Const _GENERATOR_SECTION_NAME As String = "idGenerator"
    Private Const _SEED_ELEMENT_NAME As String = "seed"
#End Region


#Region " Constructors "

    ''' <summary>
    ''' Contstructor
    ''' </summary>
    Friend Sub New(ByVal prefixText As String, ByVal startNumber As Long)

        _prefix = prefixText
        _nextNumberToUse = startNumber

    End Sub

#End Region


#Region " Methods "

    ''' <summary>
    ''' Returns next id
    ''' </summary>
    Friend Function GetNextId() As String

        ' For example, prefix "blk" with counter 7 gives "blk_7", and the counter then becomes
        ' 8. Numbers are not padded.
        Dim nextId As String = _prefix & "_" & CStr(_nextNumberToUse)
        ' Long arithmetic is checked in VB, so incrementing past Long.MaxValue throws
        ' OverflowException.
        _nextNumberToUse += 1
        Return nextId
    End Function

    ''' <summary>
    ''' Throws ModelException when the idGenerator section is missing. Long.Parse throws when
    ''' the seed is not a whole number.
    ''' </summary>
    Public Sub Load(ByVal node As System.Xml.XmlNode, ByVal version As System.String)
        Dim rootNode As XmlNode = node.SelectSingleNode(_GENERATOR_SECTION_NAME)
        If rootNode Is Nothing Then
            Throw New ModelException("GENERATOR_SECTION_DOES_NOT_EXIST")
        End If

        ' Load all the data related to idGenerator
        Dim element As XmlNode
        ' Elements other than seed are ignored. If there are several seeds the last one wins;
        ' with none, the counter keeps its constructor value.
        For Each element In rootNode

            If element.Name.Equals(_SEED_ELEMENT_NAME) Then
                _nextNumberToUse = Long.Parse(element.InnerText)
            End If

        Next
    End Sub

    ''' <summary>
    '''Saves local information to an XmlNode.
    ''' </summary>
    ''' <param name="method">is the XmlDocument to which the information shall be saved.</param>
    ''' <param name="node">is the XmlNode to which data shall be added.</param>
    Friend Sub Save(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        ' Add the root section
        Dim idGeneratorRootNode As System.Xml.XmlElement = method.CreateElement(_GENERATOR_SECTION_NAME)
        node.AppendChild(idGeneratorRootNode)
        Dim element As System.Xml.XmlElement = idGeneratorRootNode

        ' Add the seed node
        element = method.CreateElement(_SEED_ELEMENT_NAME)
        ' Saves the next number to hand out, not the last one issued.
        element.InnerText = _nextNumberToUse.ToString()
        idGeneratorRootNode.AppendChild(element)
        idGeneratorRootNode.AppendChild(element)
    End Sub


#End Region


End Class
