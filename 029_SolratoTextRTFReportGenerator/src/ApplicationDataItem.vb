Option Explicit On
Imports System.IO
Imports System.Xml
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.Utilities

''' <summary>
''' Represents an item in a data file
''' </summary>
''' <remarks>
''' Class used by ApplicationData to represent loaded bag collection data
''' </remarks>
Public Class ApplicationDataItem
   Private _name As String
   Private _rawData As String
   ''' <summary>
   ''' Parsed form of _rawData, built on first read of Data and dropped whenever RawData changes.
   ''' </summary>
   Private _data As ResultItem
   Private _dirty As Boolean = False

   ' Constants used in XML decoding
   Private Const _XMLBAGCOLLECTION_TAG As String = "xmlBagCollection"
   Private Const _XMLBAG_TAG As String = "xmlBag"
   Private Const _VERSION_ATTRIBUTE As String = "version"
   Private Const _KEY_ATTRIBUTE As String = "key"
   Private Const _NAME_ATTRIBUTE As String = "name"
   Private Const _VALUE_ATTRIBUTE As String = "value"
   Private Const _ITEM_STRING As String = "string"
   Private Const _ITEM_INTEGER As String = "integer"
   Private Const _ITEM_LONG As String = "long"
   Private Const _ITEM_BOOLEAN As String = "boolean"
   Private Const _ITEM_DOUBLE As String = "double"
   Private Const _ITEM_XMLBAG As String = "xmlBagItem"
   Private Const _VALUE_TRUE As String = "true"
   Private Const _VALUE_FALSE As String = "false"
   Private Const _VALUEASATTRIBUTE_VERSION As Integer = 1


   ''' <summary>
   ''' Returns the name of the data item (ie stream name)
   ''' </summary>
   ''' <value>Data item name</value>
   Public ReadOnly Property Name() As String
      Get
         Return _name
      End Get
   End Property


   ''' <summary>
   ''' Returns the data as result item framework
   ''' </summary>
   ''' <value>ResultItem</value>
   Public ReadOnly Property Data() As ResultItem
      Get
         ' Parsing is deferred until the data is first asked for, and happens again after
         ' RawData has been replaced.
         If _data Is Nothing Then
            LoadBags()
         End If
         Return _data
      End Get
   End Property

   ''' <summary>
   ''' Returns or sets the data in raw format (ie XML or Ini)
   ''' </summary>
   ''' <value>String containing raw data</value>
   Public Property RawData() As String
      Get
         Return _rawData
      End Get
      Set(ByVal Value As String)
         ' Only a real change marks the item dirty and discards the parsed tree, so assigning
         ' the same text leaves Dirty as it was.
         If Value <> _rawData Then
            _rawData = Value
            _dirty = True
            ' Anything built through Data is lost here; only the new raw text survives.
            _data = Nothing
         End If
      End Set
   End Property

   ''' <summary>
   ''' Indicates if data has been modified or not
   ''' </summary>
   ''' <value>True/False</value>
   Public Property Dirty() As Boolean
      Get
         Return _dirty
      End Get
      Set(ByVal Value As Boolean)
         ' The flag can be cleared without saving, so it only means what callers keep it
         ' meaning.
         _dirty = Value ' allow to reset the dirty flag
      End Set
   End Property


   ''' <summary>
   ''' Creates ApplicationDataItem instance
   ''' </summary>
   ''' <param name="storageHandle">Handle of the storage to operate on</param>
   ''' <param name="streamName">Name to give to the stream which is used as the data item name</param>
   Public Sub New(ByVal storageHandle As Integer, ByVal streamName As String)

      _name = streamName
      ' The stream is read once, here; a stream that cannot be read gives an empty item.
      _rawData = LoadStream(storageHandle, streamName)

   End Sub


   ''' <summary>
   ''' Loads a stream from the storage
   ''' </summary>
   ''' <param name="storageHandle">Generic data storage handle</param>
   ''' <param name="streamName">Name of the stream/file</param>
   ''' <returns>String containing stream data, or an empty string if the stream cannot be read</returns>
   Private Shared Function LoadStream(ByVal storageHandle As Integer, ByVal streamName As String) As String
      Dim nlErrorCode As Integer
      Dim sData As String
      Dim iSize As Integer

      ' The size is asked for first so the load buffer can be made to fit.
      nlErrorCode = dStmGetSize(storageHandle, streamName, iSize)
      If nlErrorCode <> 0 Then
         ' Treat a missing stream as empty
         Return ""
      End If

      ' The buffer is one character longer than the stream and is padded with nulls; the result
      ' is cut back to iSize, so a 10-character stream gives an 11-character buffer and returns
      ' its first 10.
      sData = New String(vbNullChar, iSize + 1)
      nlErrorCode = dStmLoad(storageHandle, streamName, sData, sData.Length, iSize)
      If nlErrorCode <> 0 Then
         Return ""
      End If
      Return sData.Substring(0, iSize)

   End Function

   ''' <summary>
   ''' Checks if data item stream contains xml or not (else assumes ini format)
   ''' </summary>
   Private Function ContainsXmlData() As Boolean
      ' Only tabs and spaces are skipped before the '<' test; any other leading character sends
      ' the text to the INI parser.
      Return _rawData.Trim(ControlChars.Tab, " "c).StartsWith("<")
   End Function

   ''' <summary>
   ''' Loads bag collection data assuming it is stored in ini file format
   ''' </summary>
   ''' <remarks>
   ''' Example format:
   ''' [mainSegment01]
   ''' color=3
   ''' red=True
   ''' green=False
   ''' blue=True
   ''' dataisstalled=False
   ''' rpos=5
   ''' 
   ''' [anotherBag]
   ''' moredata=25
   ''' </remarks>
   Private Sub LoadBagsAsIniFileData()

      Dim currentBag As ResultItem = Nothing
      Dim line As String
      Dim reader As StringReader
      Dim pos As Integer
      Dim bagsLoaded As Integer = 0
      Dim bagName As String
      Dim key As String
      Dim prefix As String
      Dim valueString As String

      Try
         reader = New StringReader(_rawData)
         Try
            ' Read line by line
            line = reader.ReadLine()
            While Not line Is Nothing
               line = line.Trim(ControlChars.Tab, " "c)
               If Not line Is Nothing AndAlso line.Trim().Length > 0 Then
                  If line.StartsWith(";") Then
                     ' Ignore comments starting with ";"
                  ElseIf line.StartsWith("[") Then ' start of a bag
                     ' The bag name is the text after '[' up to the first ']', so "[abc]x"
                     ' gives "abc"; without a ']' the rest of the line is used.
                     bagName = line.Substring(1)
                     pos = bagName.IndexOf("]"c)
                     If pos >= 0 Then
                        bagName = bagName.Substring(0, pos)
                     End If
                     bagsLoaded += 1
                     currentBag = _data.GetOrCreateResultItem(bagName)
                  Else ' assumed to be a key=value entry
                     pos = line.IndexOf("="c)
                     ' Lines with no '=' or with an empty key (starting with '=') are ignored.
                     If pos > 0 Then
                        If currentBag Is Nothing Then
                           ' Entries that come before any section header go into a bag named
                           ' "untitled".
                           currentBag = _data.GetOrCreateResultItem("untitled")
                        End If
                        ' This counts headers seen so far. Only entries before any header are
                        ' read untyped; those under a header are typed. Example: "x=S5" stores
                        ' "S5" before the first header and "5" under any header.
                        If bagsLoaded < 1 Then
                           ' version 1.0
                           currentBag.GetOrCreateResultItem(line.Substring(0, pos), New Token(line.Substring(pos + 1)))
                        Else
                           ' post version 1.0
                           key = line.Substring(0, pos)
                           ' In a typed bag an entry ending in '=' has no prefix letter and is
                           ' stored as an empty value.
                           If pos + 1 < line.Length Then
                              prefix = line.Substring(pos + 1, 1).ToUpper()
                              valueString = line.Substring(pos + 2)
                           Else
                              prefix = ""
                              valueString = ""
                           End If
                           Select Case prefix ' follow System.Data.DbType (sans DataTime)
                              Case "B" ' Boolean
                                 ' Only "0" gives False; any other text, including "False",
                                 ' gives True.
                                 If valueString.Trim() = "0" Then
                                    currentBag.GetOrCreateResultItem(key, New Token(False))
                                 Else
                                    currentBag.GetOrCreateResultItem(key, New Token(True))
                                 End If
                              Case "I" ' Integer
                                 ' Integers are stored as Double tokens and parsed with the
                                 ' invariant culture; a parse failure fails the whole load.
                                 currentBag.GetOrCreateResultItem(key, New Token(CDbl(Integer.Parse(valueString, Globalization.NumberStyles.Integer, System.Globalization.NumberFormatInfo.InvariantInfo))))
                              Case "R" ' Real
                                 currentBag.GetOrCreateResultItem(key, New Token(CDbl(Double.Parse(valueString, Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo))))
                              Case "S" ' String
                                 currentBag.GetOrCreateResultItem(key, New Token(valueString))
                              ' An unknown prefix keeps the letter as part of the value, so
                              ' "x=Q12" stores "Q12".
                              Case Else
                                 ' Not recognized - keep the raw value
                                 currentBag.GetOrCreateResultItem(key, New Token(line.Substring(pos + 1)))
                           End Select
                        End If
                     End If
                  End If
               End If
               line = reader.ReadLine()
            End While
         Finally
            ' The reader is closed even when parsing throws.
            reader.Close()
         End Try
      Catch ex As Exception
         ' Any failure is reported as one load error, with the original exception inside.
         Throw New RTFReportException(RTFReportExceptionType.FailedToLoadAndInterpretApplicationIniFileData, ex)
      End Try

   End Sub


   ''' <summary>
   ''' Loads a one item from the xml node in a bag collection and adds it to the supplied bag
   ''' </summary>
   Private Sub LoadXmlKeyValueItem(ByVal result As ResultItem, ByVal node As XmlNode)
      Dim key As String = node.Attributes(_KEY_ATTRIBUTE).Value
      Dim bag As ResultItem
      Select Case node.Name
         Case _ITEM_STRING
            result.GetOrCreateResultItem(key, New Token(node.InnerText))
         Case _ITEM_INTEGER
            ' CInt and CLng follow the current culture, unlike the double case; integer and
            ' long values both end up as Double tokens.
            result.GetOrCreateResultItem(key, New Token(CDbl(CInt(node.InnerText))))
         Case _ITEM_BOOLEAN
            ' Case-insensitive; any text other than "true", including empty, gives False.
            If String.Compare(node.InnerText, _VALUE_TRUE, True) = 0 Then
               result.GetOrCreateResultItem(key, New Token(True))
            Else
               result.GetOrCreateResultItem(key, New Token(False))
            End If
         Case _ITEM_DOUBLE
            result.GetOrCreateResultItem(key, New Token(Double.Parse(node.InnerText, Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo)))
         Case _ITEM_LONG
            result.GetOrCreateResultItem(key, New Token(CDbl(CLng(node.InnerText))))
         Case _ITEM_XMLBAG
            bag = result.GetOrCreateResultItem(key)
            ' A nested bag is created under its key, and LoadXmlBag then adds a further child
            ' named by the inner xmlBag's name attribute.
            LoadXmlBag(bag, node)
         Case Else
            ' Inside a bag an unknown element name fails the whole load, while the top level
            ' only skips unknown elements.
            Throw New RTFReportException(RTFReportExceptionType.UnsupportedDataTypeInXMLNode)
      End Select
   End Sub

   ''' <summary>
   ''' Loads a one item from the xml node in a bag collection and adds it to the supplied bag (version 1)
   ''' </summary>
   Private Sub LoadXmlKeyValueItemFromVersion1(ByVal result As ResultItem, ByVal node As XmlNode)
      ' Version 1 keeps values in a "value" attribute rather than in the element text.
      Dim key As String = node.Attributes(_KEY_ATTRIBUTE).Value
      Dim bag As ResultItem
      Select Case node.Name
         Case _ITEM_STRING
            result.GetOrCreateResultItem(key, New Token(node.Attributes(_VALUE_ATTRIBUTE).Value))
         Case _ITEM_INTEGER
            result.GetOrCreateResultItem(key, New Token(CDbl(CInt(node.Attributes(_VALUE_ATTRIBUTE).Value))))
         Case _ITEM_BOOLEAN
            If String.Compare(node.Attributes(_VALUE_ATTRIBUTE).Value, _VALUE_TRUE, True) = 0 Then
               result.GetOrCreateResultItem(key, New Token(True))
            Else
               result.GetOrCreateResultItem(key, New Token(False))
            End If
         Case _ITEM_DOUBLE
            result.GetOrCreateResultItem(key, New Token(Double.Parse(node.Attributes(_VALUE_ATTRIBUTE).Value, Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo)))
         Case _ITEM_LONG
            result.GetOrCreateResultItem(key, New Token(CDbl(CLng(node.Attributes(_VALUE_ATTRIBUTE).Value))))
         Case _ITEM_XMLBAG
            bag = result.GetOrCreateResultItem(key)
            LoadXmlBag(bag, node)
         Case Else
            Throw New RTFReportException(RTFReportExceptionType.UnsupportedDataTypeInXMLNode)
      End Select
   End Sub

   ''' <summary>
   ''' Loads one xmlbag from the given xml node and merges it with the supplied bag
   ''' </summary>
   ''' <param name="bagNode">XmlBag or XmlBagItem node</param>
   Private Sub LoadXmlBag(ByVal result As ResultItem, ByVal bagNode As XmlNode)
      Dim keyValueNode As XmlNode
      Dim bag As ResultItem
      Dim attribute As XmlAttribute
      Dim bagName As String
      Dim version As Integer

      ' An xmlBagItem holds its bag in a child xmlBag element, which must be present.
      If bagNode.Name <> _XMLBAG_TAG Then
         bagNode = bagNode.SelectSingleNode(_XMLBAG_TAG)
      End If

      attribute = bagNode.Attributes(_NAME_ATTRIBUTE)
      If attribute Is Nothing Then
         bagName = "untitled"
      Else
         bagName = attribute.Value
      End If
      bag = result.GetOrCreateResultItem(bagName)

      ' A bag with no version attribute is read in the version 1 layout, so text-valued bags
      ' must state a version other than 1.
      version = 1
      attribute = bagNode.Attributes(_VERSION_ATTRIBUTE)
      If Not attribute Is Nothing Then
         version = CInt(attribute.Value)
      End If

      If version = _VALUEASATTRIBUTE_VERSION Then
         ' In case XmlBagCollection was written with version 1 code
         For Each keyValueNode In bagNode.ChildNodes
            LoadXmlKeyValueItemFromVersion1(bag, keyValueNode)
         Next
      Else
         ' In case XmlBagCollection was written with version > 1 code
         ' Notes:
         '  * Do not look for any version number as they must be backwards compatible
         For Each keyValueNode In bagNode.ChildNodes
            LoadXmlKeyValueItem(bag, keyValueNode)
         Next
      End If
   End Sub

   ''' <summary>
   ''' Loads bag collection data assuming it is stored in XML format
   ''' </summary>
   Private Sub LoadBagsAsXml()
      Dim xBagCollection As XmlNode
      Dim xDoc As XmlDocument
      Dim xBag As XmlNode

      Try

         ' Load the xml document
         xDoc = New XmlDocument()
         ' No external DTDs or entities are fetched while parsing.
         xDoc.XmlResolver = Nothing
         xDoc.LoadXml(_rawData)

         ' Step into the xmlBagCollection node
         xBagCollection = xDoc.SelectSingleNode(_XMLBAGCOLLECTION_TAG)

         ' Add bags and data items
         For Each xBag In xBagCollection.ChildNodes
            ' Top-level children other than xmlBag are skipped.
            If xBag.Name = _XMLBAG_TAG Then
               LoadXmlBag(_data, xBag)
            End If
         Next
      Catch ex As Exception
         Throw New RTFReportException(RTFReportExceptionType.FailedToLoadAndInterpretApplicationXmlData, ex)
      End Try

   End Sub

   ''' <summary>
   ''' Load data from raw data into bag collection framework (tokens)
   ''' </summary>
   ''' <remarks>Supports both XML format and pre-XML data format</remarks>
   Private Sub LoadBags()

      'First feel for XML
      _data = New ResultItem(DirectCast(Nothing, ResultItem), "root")
      If ContainsXmlData() Then
         LoadBagsAsXml()
      Else
         LoadBagsAsIniFileData()
      End If

   End Sub

   ''' <summary>
   ''' Saves a data stream into the supplied storage with a different stream name
   ''' </summary>
   ''' <param name="storageHandle">Handle of the storage to save stream into</param>
   ''' <param name="streamName">The name of the stream to create/modify in the storage</param>
   Public Sub SaveAs(ByVal storageHandle As Integer, ByVal streamName As String)

      Dim nlErrorCode As Integer

      ' Only the raw text is written; the parsed tree is never serialized back.
      nlErrorCode = dStmSave(storageHandle, streamName, _rawData, _rawData.Length)
      If nlErrorCode <> 0 Then
         Throw New RTFReportException(RTFReportExceptionType.FailedToSaveDataStream, nlErrorCode.ToString(), streamName)
      End If
      ' The dirty flag is cleared only after a successful save.
      _dirty = False

   End Sub

   ''' <summary>
   ''' Save data item into the supplied storage under its original stream name
   ''' </summary>
   ''' <param name="storageHandle">Handle of the storage name to save stream into</param>
   Public Sub Save(ByVal storageHandle As Integer)
      SaveAs(storageHandle, _name)
   End Sub

End Class
