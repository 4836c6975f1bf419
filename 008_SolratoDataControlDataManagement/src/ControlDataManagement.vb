' Holds per-spot ligand and immobilization data for a chip, and a set of number-formatting
' helpers. The spot data can be read from a result block, an INI section or XML, and it is written
' back to XML. SpotInformationItemCollection creates one SpotInformationItem for each flow cell
' and spot, numbering both from 1. It fills each item from one source and then adds it under its
' Name. Each item keeps a reference to its owning ChipInformation, and the setters call that
' owner's MakeDirty only when a value really changes. NumberFormatter turns doubles into
' fixed-decimal, significant-digit, trimmed or engineering strings, and throws
' NumberFormatterException for digit counts outside its accepted range.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Imports Solrato.Data.DataManagementBase
Imports Solrato.ExceptionManagement
Imports Solrato.Framework
Imports Solrato.IO
Imports Solrato.XmlManagement


#Region "Result file handling"

''' <summary>
''' One spot's ligand name, level, molecular weight, immobilization date, comment and result file,
''' identified by its flow cell number and spot number.
''' </summary>
Public Class SpotInformationItem
    Inherits SpotInformationItemBase
    Implements System.ICloneable

#Region "Public subs and functions"

    Public Sub New(ByVal usedInChipInformation As ChipInformation)
        MyBase.New(usedInChipInformation)
    End Sub


    Public Sub New(ByVal usedInChipInformation As ChipInformation, ByVal flowCellNumber As Integer, ByVal spotNumber As Integer)
        MyBase.New(usedInChipInformation, flowCellNumber, spotNumber)
    End Sub


    ''' <summary>
    ''' Fills the item from an XML node in the shape SaveInXmlSection writes, including the flow
    ''' cell and spot numbers.
    ''' </summary>
    Public Sub New(ByVal usedInChipInformation As ChipInformation, ByVal node As XmlNode)
        MyBase.New(usedInChipInformation)
        LoadFromXml(node)
    End Sub


    ''' <summary>
    ''' Reads one spot's fields from a result block. Returns 0 when every read succeeds, or the
    ''' first negative code otherwise, which leaves the later fields unread. Each field is read
    ''' twice. The first call, with buffer length 0, gives a length l. The second call gets a buffer
    ''' of Max(10, l + 1) spaces, and its non-negative result is the number of characters to keep.
    ''' For example, l = 25 gives a 26-character buffer.
    ''' </summary>
    Friend Function ResultFileOpen(ByVal resultBlockHandle As Integer) As Integer
        Dim ret As Integer
        Dim err As Integer
        Dim s As String = ""
        Dim l As Integer

        ' Spot information is stored as a result block containing:
        ' A row for each spot.
        ' Group 1 : Ligand data
        ' Info 1 : Ligand name
        ' Info 2 : Ligand Level (string formatted double value, "12345.12345")
        ' Info 3 : Immobilization date (string formatted double value, "12345.12345")
        ' Info 5 : Immobilization result file
        ' Info 4 : Immobilization comment

        ' Open ligand data
        l = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 1, s, 0)
        s = Space(Math.Max(10, l + 1))
        err = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 1, s, Len(s))
        ' A code of -74 is not treated as a failure: the ligand name becomes empty, and the
        ' ligand-only fields below are reset instead of read.
        If err = -74 Then
            _ligandName = ""
        Else
            If err < 0 Then Return err
            _ligandName = s.Substring(0, err)
        End If

        ' Level, date and result file are read only for spots that have a ligand name. Other spots
        ' get a level of 0, the default DateTime and an empty result file.
        If _ligandName.Length > 0 Then

            l = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 2, s, 0)
            s = Space(Math.Max(10, l + 1))
            err = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 2, s, Len(s))
            If err = -74 Then
                _ligandLevel = System.Double.NaN
            Else
                If err < 0 Then
                    _ligandLevel = System.Double.NaN
                    Return err
                End If
                ' The text is parsed with InvariantInfo, so the result does not depend on the
                ' user's locale.
                _ligandLevel = Double.Parse(s.Substring(0, err), NumberStyles.Float, NumberFormatInfo.InvariantInfo)
            End If

            l = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 3, s, 0)
            s = Space(Math.Max(10, l + 1))
            err = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 3, s, Len(s))
            If err = -74 Then
                _immobilizationDate = New DateTime
            Else
                If err < 0 Then
                    _immobilizationDate = New DateTime
                    Return err
                End If
                ' The text is an OLE Automation day count, so its fraction is the time of day; for
                ' example, .5 adds twelve hours.
                Dim oaTime As Double = Double.Parse(s.Substring(0, err), NumberStyles.Float, NumberFormatInfo.InvariantInfo)
                _immobilizationDate = DateTime.FromOADate(oaTime)
            End If

            ' Unlike level and date, the result file has no -74 case, so any negative code fails
            ' the whole read.
            l = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 5, s, 0)
            s = Space(Math.Max(10, l + 1))
            err = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 5, s, Len(s))
            If err < 0 Then Return err
            _immobilizationResultFile = s.Substring(0, err)

        Else
            _ligandLevel = 0.0
            _immobilizationDate = New DateTime
            _immobilizationResultFile = ""
        End If

        ' Open immobilization comment
        l = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 4, s, 0)
        s = Space(Math.Max(10, l + 1))
        err = Bdata2.dRFGetChipSpotData(resultBlockHandle, 1, _flowCellNumber, _spotNumber, 4, s, Len(s))
        If err < 0 Then Return err

        _immobilizationComment = s.Substring(0, err)
        ' ExtractLigandMolecularWeight fills _ligandMolecularWeight from the comment text. Its
        ' Boolean result is not used here, while LoadFromIniFile does use it.
        ExtractLigandMolecularWeight(_immobilizationComment, _ligandMolecularWeight)
        Return ret
    End Function


    Public Overloads Function GetSaveStream(ByVal preserveOS9Compatiblity As Boolean) As String
        Return MyBase.GetSaveStream(preserveOS9Compatiblity)
    End Function


    ''' <summary>
    ''' Spot name, ligand name, comment and result file are written as attributes, and the other
    ''' values as child elements. LoadFromXml reads the same split, so the two methods must change
    ''' together.
    ''' </summary>
    Public Sub SaveInXmlSection(ByVal section As XmlSection)
        section.AddChildNode("SpotName", _spotName, XmlSectionValueNodeType.Attribute)
        section.AddChildNode("LigandName", _ligandName, XmlSectionValueNodeType.Attribute)
        section.AddChildNode("LigandLevel", _ligandLevel)
        section.AddChildNode("LigandMolecularWeight", _ligandMolecularWeight)
        section.AddChildNode("ImmobilizationDate", _immobilizationDate)
        section.AddChildNode("ImmobilizationComment", _immobilizationComment, XmlSectionValueNodeType.Attribute)
        section.AddChildNode("ImmobilizationResultFile", _immobilizationResultFile, XmlSectionValueNodeType.Attribute)
        section.AddChildNode("FlowCellNumber", _flowCellNumber)
        section.AddChildNode("SpotNumber", _spotNumber)
    End Sub


    ''' <summary>
    ''' Every value except LigandMolecularWeight is required. If one is missing, SelectSingleNode
    ''' returns Nothing and the InnerText access throws. Level and date are parsed with invariant
    ''' formats.
    ''' </summary>
    Public Sub LoadFromXml(ByVal node As XmlNode)
        _spotName = node.SelectSingleNode("@SpotName").InnerText
        _ligandName = node.SelectSingleNode("@LigandName").InnerText
        _ligandLevel = Double.Parse(node.SelectSingleNode("LigandLevel").InnerText, NumberFormatInfo.InvariantInfo)

        ' Work around OS11 bug where ligand molecular weights was saved incorrectly.
        Dim ligandMwNode As XmlNode = node.SelectSingleNode("LigandMolecularWeight")
        ' A missing or empty weight leaves _ligandMolecularWeight at the value the item already
        ' held.
        If Not ligandMwNode Is Nothing AndAlso Not String.IsNullOrEmpty(ligandMwNode.InnerText) Then
            _ligandMolecularWeight = Integer.Parse(ligandMwNode.InnerText, NumberFormatInfo.InvariantInfo)
        End If
        ' end of workaround

        _immobilizationDate = DateTime.Parse(node.SelectSingleNode("ImmobilizationDate").InnerText, DateTimeFormatInfo.InvariantInfo)
        _immobilizationComment = node.SelectSingleNode("@ImmobilizationComment").InnerText
        _immobilizationResultFile = node.SelectSingleNode("@ImmobilizationResultFile").InnerText
        _flowCellNumber = CType(node.SelectSingleNode("FlowCellNumber").InnerText, Integer)
        _spotNumber = CType(node.SelectSingleNode("SpotNumber").InnerText, Integer)
    End Sub

#End Region

#Region "Friend subs and functions"

    ''' <summary>
    ''' Reads the spot from an INI section whose keys end in the flow cell and spot number. For flow
    ''' cell 2, spot 3, it reads Ligand2,3, LigandMW2,3, ImmobFile2,3, ImmobDate2,3, Level2,3 and
    ''' Comment2,3. A missing or unparsable date gives the default DateTime, and a missing or
    ''' unparsable level gives NaN.
    ''' </summary>
    Friend Sub LoadFromIniFile(ByVal iniFile As IniFile, ByVal section As String)
        Dim ligandMolecularWeight As Integer
        Dim oaTime As Double
        Dim iniKeyFlowCellAndSpot As String = String.Format("{0},{1}", _flowCellNumber.ToString, _spotNumber.ToString)
        Dim iniValue As String

        _ligandName = iniFile.GetString(section, "Ligand" + iniKeyFlowCellAndSpot, "")
        _ligandMolecularWeight = iniFile.GetInteger(section, "LigandMW" + iniKeyFlowCellAndSpot, -1)
        _immobilizationResultFile = ReadIniFileMultiRowValue(iniFile, section, "ImmobFile" + iniKeyFlowCellAndSpot, "")
        iniValue = iniFile.GetString(section, "ImmobDate" + iniKeyFlowCellAndSpot, "")
        If iniValue.Length > 0 AndAlso Double.TryParse(iniValue, NumberStyles.Float, NumberFormatInfo.InvariantInfo, oaTime) Then
            _immobilizationDate = DateTime.FromOADate(oaTime)
        Else
            _immobilizationDate = New DateTime
        End If
        iniValue = iniFile.GetString(section, "Level" + iniKeyFlowCellAndSpot, "")
        If iniValue.Length = 0 OrElse Not Double.TryParse(iniValue, NumberStyles.Float, NumberFormatInfo.InvariantInfo, _ligandLevel) Then
            _ligandLevel = System.Double.NaN
        End If
        iniValue = iniFile.GetString(section, "Comment" + iniKeyFlowCellAndSpot, "")
        ' The weight from the comment is used only when extraction succeeds and LigandMW was
        ' absent, which leaves its -1 default. An explicit LigandMW key therefore wins over the
        ' comment.
        If ExtractLigandMolecularWeight(iniValue, ligandMolecularWeight) AndAlso _ligandMolecularWeight < 0 Then
            _ligandMolecularWeight = ligandMolecularWeight
        End If
        _immobilizationComment = iniValue
    End Sub


    ''' <summary>
    ''' Joins a value split over several keys: key, then key(2), key(3) and so on, stopping at the
    ''' first empty value. For example, values abc and def give abcdef. defaultValue applies only to
    ''' the first key.
    ''' </summary>
    Private Function ReadIniFileMultiRowValue(ByVal iniFile As IniFile, ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim retVal As String = ""
        Dim sb As New StringBuilder
        Dim iniKey As String = key
        Dim i As Integer = 1
        retVal = iniFile.GetString(section, iniKey, defaultValue)
        While (retVal.Length > 0)
            sb.Append(retVal)
            i = i + 1
            iniKey = key + "(" + i.ToString + ")"
            retVal = iniFile.GetString(section, iniKey, "")
        End While
        Return sb.ToString
    End Function

#End Region

#Region "Public setters"

    ''' <summary>
    ''' Each setter marks the owning ChipInformation dirty only when the new value differs, so
    ''' assigning the current value keeps the chip clean.
    ''' </summary>
    Public Sub SetLigandName(ByVal ligandName As String)
        If _ligandName <> ligandName Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _ligandName = ligandName
        End If
    End Sub


    Public Sub SetLigandMolecularWeight(ByVal ligandMolecularWeight As Integer)
        If _ligandMolecularWeight <> ligandMolecularWeight Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _ligandMolecularWeight = ligandMolecularWeight
        End If
    End Sub

    ''' <summary>
    ''' NaN compares unequal to everything, itself included, so passing NaN always marks the chip
    ''' dirty, even when the level is already NaN.
    ''' </summary>
    Public Sub SetLigandLevel(ByVal level As Double)
        If _ligandLevel <> level Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _ligandLevel = level
        End If
    End Sub

    Public Sub SetImmobilizationDate(ByVal immobilizationDate As DateTime)
        If _immobilizationDate <> immobilizationDate Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _immobilizationDate = immobilizationDate
        End If
    End Sub

    Public Sub SetImmobilizationComment(ByVal comment As String)
        If _immobilizationComment <> comment Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _immobilizationComment = comment
        End If
    End Sub

    Public Sub SetImmobilizationResultFile(ByVal resultFile As String)
        If _immobilizationResultFile <> resultFile Then
            CType(_chipInformation, ChipInformation).MakeDirty()
            _immobilizationResultFile = resultFile
        End If
    End Sub

    ''' <summary>
    ''' Only changes the owner and marks neither chip dirty. Later setter calls will dirty the new
    ''' owner.
    ''' </summary>
    Friend Sub SetChipInformation(ByVal newChipInformation As ChipInformation)
        _chipInformation = newChipInformation
    End Sub

#End Region

#Region "ICloneable Support"
    ''' <summary>
    ''' Copies every field into a new item that shares the same ChipInformation owner. Setter calls
    ''' on the copy therefore dirty that same chip until SetChipInformation moves it.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As New SpotInformationItem(CType(_chipInformation, ChipInformation))
        copy._flowCellNumber = _flowCellNumber
        copy._immobilizationComment = _immobilizationComment
        copy._immobilizationDate = _immobilizationDate
        copy._immobilizationResultFile = _immobilizationResultFile
        copy._ligandLevel = _ligandLevel
        copy._ligandMolecularWeight = _ligandMolecularWeight
        copy._ligandName = _ligandName
        copy._spotName = _spotName
        copy._spotNumber = _spotNumber
        Return copy
    End Function
#End Region

End Class


#Region "SpotInformationItemCollection"
Public Class SpotInformationItemCollection
    Inherits SpotInformationItemCollectionBase

    Public Sub New(ByVal usedInChipProperties As ChipInformation)
        MyBase.New(usedInChipProperties)
    End Sub


    Friend Overloads Sub Add(ByVal spot As SpotInformationItem)
        MyBase.Add(CType(spot, SpotInformationItemBase))
    End Sub


    Default Public Overloads ReadOnly Property Item(ByVal spotName As String) As SpotInformationItem
        Get
            Return CType(MyBase.Item(spotName), SpotInformationItem)
        End Get
    End Property


    Default Public Overloads ReadOnly Property Item(ByVal flowCellNumber As Integer, ByVal spotNumber As Integer) As SpotInformationItem
        Get
            Return CType(MyBase.Item(flowCellNumber, spotNumber), SpotInformationItem)
        End Get
    End Property


    Friend Overloads Sub Remove(ByVal key As String)
        MyBase.Remove(key)
    End Sub


#Region "Friend Subs and functions"
    ''' <summary>
    ''' Creates and reads spots flow cell by flow cell, with spots 1 to NumberOfSpotsPerFlowCell
    ''' inside each cell. For example, 2 cells with 3 spots give the order 1,1 1,2 1,3 2,1 2,2 2,3.
    ''' The first negative code stops the scan and is returned. Spots already read stay in the
    ''' collection, and the failing spot is not added.
    ''' </summary>
    Friend Function ResultFileOpen(ByVal resultBlockHandle As Integer) As Integer
        Dim spot As SpotInformationItem
        Dim flowCellNumber, spotNumber As Integer

        For flowCellNumber = 1 To _chipInformation.NumberOfFlowCells
            For spotNumber = 1 To _chipInformation.NumberOfSpotsPerFlowCell
                spot = New SpotInformationItem(CType(_chipInformation, ChipInformation), flowCellNumber, spotNumber)
                Dim ret As Integer = spot.ResultFileOpen(resultBlockHandle)
                If ret < 0 Then Return ret
                _spotInformations.Add(spot.Name, spot)
            Next
        Next

        Return 0
    End Function


    ''' <summary>
    ''' Uses the same order as ResultFileOpen. No INI read here returns a failure code, so every
    ''' flow cell and spot gets an item, with defaults for missing keys.
    ''' </summary>
    Friend Sub LoadFromIniFile(ByVal chipFile As IniFile, ByVal section As String)
        Dim spot As SpotInformationItem
        Dim flowCellNumber, spotNumber As Integer

        For flowCellNumber = 1 To _chipInformation.NumberOfFlowCells
            For spotNumber = 1 To _chipInformation.NumberOfSpotsPerFlowCell
                spot = New SpotInformationItem(CType(_chipInformation, ChipInformation), flowCellNumber, spotNumber)
                spot.LoadFromIniFile(chipFile, section)
                _spotInformations.Add(spot.Name, spot)
            Next
        Next
    End Sub
#End Region

End Class
#End Region

#End Region

#Region "Number formatting support methods"

''' <summary>
''' Useful number formating functions
''' </summary>
Public Class NumberFormatter
    ''' <summary>
    ''' Formats the input value to the specified number of decimals. 
    ''' Rounds if the numberOfDecimals is less than the current decimals.
    ''' </summary>
    ''' <param name="value">The input value</param>
    ''' <param name="numberOfDecimals">	The number of decimals in the result.</param>
    ''' <param name="numberFormatInfo">A NumberFormatInfo instance defining the format of value
    ''' </param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 1234.5678 to 2 decimals returns 1234.57</remarks>
    Public Shared Function FormatDecimals(ByVal value As Double, ByVal numberOfDecimals As Integer, Optional ByVal numberFormatInfo As NumberFormatInfo = Nothing) As String
        ' The decimals are always shown, even as trailing zeros. numberOfDecimals must not be
        ' negative, because New String rejects a negative count.
        If numberFormatInfo Is Nothing Then numberFormatInfo = NumberFormatInfo.CurrentInfo
        Dim formatString As String = "0." + New String("0"c, numberOfDecimals)
        Return value.ToString(formatString, numberFormatInfo)
    End Function


    ''' <summary>
    ''' Format input value to have the given number of significant digits. 
    ''' Used to limit significant digits where there are two doubles
    ''' corresponding to one digit on the screen. For example, the point were a
    ''' vertical marker is dropped can be represented by an exact value, but the screen only
    ''' has so much granularity.
    ''' </summary>
    ''' <remarks>
    ''' Ex: 2 significant digits:  13356.7 -> 1.3E+4 
    ''' and 0.0042 -> 0.0042 and 28.9 -> 29
    ''' </remarks>
    Public Shared Function FormatToSignificantDigits(ByVal number As Double, ByVal numberOfSignificantDigits As Integer, Optional ByVal numberFormatInfo As NumberFormatInfo = Nothing) As String
        ' Validate number of digits
        If numberOfSignificantDigits < 1 OrElse numberOfSignificantDigits > 15 Then
            ' Digit counts outside 1 to 15 are rejected, which matches the roughly 15 significant
            ' decimal digits a Double holds.
            Throw New NumberFormatterException(NumberFormatterExceptionType.InvalidNumberOfDigits)
        End If

        If numberFormatInfo Is Nothing Then numberFormatInfo = NumberFormatInfo.CurrentInfo

        ' Handle invalid numbers
        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            ' Infinity and NaN are not formatted: they are returned as their culture text with a #
            ' in front, for example #NaN.
            Return "#" + number.ToString(numberFormatInfo)
        End If

        ' Calculate number of decimals needed
        Dim exponent As Integer

        If number = 0 Then
            exponent = 0
        Else
            ' Int rounds down, so for 13356.7 the exponent is 4, and for 0.0042 it is Int(-2.38) =
            ' -3.
            exponent = CType(Int(System.Math.Log10(System.Math.Abs(number))), Integer)
        End If

        Dim formatString As String

        Dim result As String

        ' handle cases in which the numbers are large enough and small enough to be presented as ordinary numbers.
        If exponent >= 0 AndAlso System.Math.Abs(number) >= 0 AndAlso System.Math.Abs(number) <= System.Math.Pow(10, numberOfSignificantDigits) Then
            If numberOfSignificantDigits <= (exponent + 1) Then
                formatString = "0"
            Else
                formatString = "0." + New String("0"c, numberOfSignificantDigits - exponent - 1)
            End If
            result = number.ToString(formatString, numberFormatInfo)
            ' handle cases in which the numbers are to small to be presented as ordinary numbers.
        ElseIf exponent < 0 AndAlso exponent >= -3 Then
            formatString = "0." + New String("0"c, (-exponent) + numberOfSignificantDigits - 1)
            result = number.ToString(formatString, numberFormatInfo)
            ' handle cases when scientific notation has to be used.
        Else
            ' All other values use E notation with digits - 1 decimals in the mantissa. For
            ' example, 13356.7 with 2 digits first formats as 1.3E+004.
            formatString = String.Format("E{0}", numberOfSignificantDigits - 1)
            Dim expString As String = number.ToString(formatString, numberFormatInfo)

            Dim pos As Integer = expString.IndexOf("E"c)
            ' Keeps the text up to and including the exponent sign. So 1.3E+004 gives the prefix
            ' 1.3E+, and the exponent text 004 becomes 4, giving 1.3E+4.
            Dim eTxt As String = expString.Substring(0, pos + 2)

            ' Minimize number of exponent digits, taken from the text, where rounding may have
            ' carried into the exponent (999999 with 3 digits gives "1.00E+006").
            result = eTxt + Integer.Parse(expString.Substring(pos + 2)).ToString()

        End If
        Return result

    End Function

    ''' <summary>
    ''' Formats to maxDigits significant digits, then drops trailing zeros and a bare separator
    ''' while keeping any exponent. For example, 2.5 with 4 digits goes from 2.500 to 2.5, and 10000
    ''' with 2 digits goes from 1.0E+4 to 1E+4. FormatToSignificantDigits throws when maxDigits is
    ''' outside 1 to 15.
    ''' </summary>
    Public Shared Function FormatToMaxDigits(ByVal number As Double, ByVal maxDigits As Integer, Optional ByVal numberFormatInfo As NumberFormatInfo = Nothing) As String
        If numberFormatInfo Is Nothing Then numberFormatInfo = NumberFormatInfo.CurrentInfo

        ' Handle invalid numbers
        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            Return "#" + number.ToString(numberFormatInfo)
        End If

        Dim sNumber As String = FormatToSignificantDigits(number, maxDigits, numberFormatInfo)

        ' Zap any ending zeros
        Dim i As Integer = sNumber.IndexOf(numberFormatInfo.NumberDecimalSeparator)
        ' Text without the decimal separator, such as 29, is returned unchanged, so the zeros of
        ' whole numbers are kept.
        If i >= 0 Then
            Dim j As Integer = sNumber.IndexOf("E"c)
            Dim suffix As String = ""
            Dim mantissa As String
            If j > 0 Then
                suffix = sNumber.Substring(j)
                mantissa = sNumber.Substring(0, j)
            Else
                mantissa = sNumber
            End If

            While mantissa.EndsWith("0")
                mantissa = mantissa.Substring(0, mantissa.Length - 1)
            End While
            If mantissa.EndsWith(numberFormatInfo.NumberDecimalSeparator) Then
                mantissa = mantissa.Substring(0, mantissa.Length - 1)
            End If
            Return mantissa + suffix
        End If
        Return sNumber
    End Function

    ''' <summary>
    ''' Works like FormatToSignificantDigits, but its E notation always uses an exponent that is a
    ''' multiple of 3, and it requires at least 3 digits.
    ''' </summary>
    Public Shared Function FormatToEngineeringFormat(ByVal number As Double, ByVal numberOfDigits As Integer, ByVal removeEndingZeros As Boolean, Optional ByVal numberFormatInfo As NumberFormatInfo = Nothing) As String

        ' Validate number of digits
        If numberOfDigits < 3 OrElse numberOfDigits > 15 Then
            Throw New NumberFormatterException(NumberFormatterExceptionType.InvalidNumberOfDigits)
        End If

        If numberFormatInfo Is Nothing Then numberFormatInfo = NumberFormatInfo.CurrentInfo

        ' Handle invalid numbers
        If Double.IsInfinity(number) OrElse Double.IsNaN(number) Then
            Return "#" + number.ToString(numberFormatInfo)
        End If

        ' Calculate number of decimals needed
        Dim exponent As Integer
        If number = 0 Then
            exponent = 0
        Else
            exponent = CType(Int(Math.Log10(Math.Abs(number))), Integer)
        End If

        ' Handle simple cases with 0 < value < 10 ^ numberOfDigits
        Dim formatString As String
        Dim result As String
        If exponent >= 0 AndAlso Math.Abs(number) >= 0 AndAlso Math.Abs(number) <= Math.Pow(10, numberOfDigits) Then
            If numberOfDigits <= (exponent + 1) Then
                formatString = "0"
            Else
                formatString = "0." + New String("0"c, numberOfDigits - exponent - 1)
            End If
            result = number.ToString(formatString, numberFormatInfo)
            If removeEndingZeros Then result = ZapEndingZeros(result, numberFormatInfo)
            Return result
        End If

        ' Handle simple cases with 1 > value >= 10 ^ -1
        If exponent < 0 AndAlso exponent >= -1 Then
            formatString = "0." + New String("0"c, -exponent + numberOfDigits - 1)
            result = number.ToString(formatString, numberFormatInfo)
            If removeEndingZeros Then result = ZapEndingZeros(result, numberFormatInfo)
            Return result
        End If

        ' Calculate exponent to use
        Dim expMod3 As Integer = exponent Mod 3
        If expMod3 < 0 Then expMod3 = 3 + expMod3
        exponent -= expMod3

        ' Calculate numberFormat to use
        Dim digitsBefore As Integer = CType(Math.Floor(Math.Log10(Math.Abs(number * Math.Pow(10, -exponent)))), Integer) + 1
        formatString = New String("0"c, Math.Max(1, digitsBefore)) + "." + New String("0"c, Math.Max(0, numberOfDigits - digitsBefore))
        result = (number * Math.Pow(10, -exponent)).ToString(formatString, numberFormatInfo)
        If removeEndingZeros Then result = ZapEndingZeros(result, numberFormatInfo)

        Dim sb As New StringBuilder(result, 32)
        sb.Append("E"c)
        ' Only exponents of zero or more get an explicit plus; negative ones already carry their
        ' minus from ToString, as in 45.6E-3.
        If exponent >= 0 Then sb.Append("+"c)
        sb.Append(exponent.ToString("0"))
        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Strips trailing zeros and then a bare separator, but only when the separator comes after at
    ''' least one character. So 12.300 becomes 12.3 and 5.000 becomes 5.
    ''' </summary>
    Private Shared Function ZapEndingZeros(ByVal numberString As String, ByVal numberFormatInfo As NumberFormatInfo) As String
        If numberString.IndexOf(numberFormatInfo.NumberDecimalSeparator) > 0 Then
            While (numberString.EndsWith("0"))
                numberString = numberString.Substring(0, numberString.Length - 1)
            End While

            If (numberString.EndsWith(numberFormatInfo.NumberDecimalSeparator)) Then
                numberString = numberString.Substring(0, numberString.Length - 1)
            End If
        End If

        Return numberString
    End Function

End Class


''' <summary>
''' Stores the NumberFormatterExceptionType name as the base exception's type text.
''' </summary>
Public Class NumberFormatterException
    Inherits SolratoException

    Public Sub New(ByVal type As NumberFormatterExceptionType)
        MyBase.New(type.ToString)
    End Sub


    Public Sub New(ByVal type As NumberFormatterExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public ReadOnly Property Type() As NumberFormatterExceptionType
        Get
            ' Parses the stored text back into the enum, ignoring case. This works because both
            ' constructors store type.ToString.
            Return CType([Enum].Parse(GetType(NumberFormatterExceptionType), MyBase.Type, True), NumberFormatterExceptionType)
        End Get
    End Property

End Class
#End Region
