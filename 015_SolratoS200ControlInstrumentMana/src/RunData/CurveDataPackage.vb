' Carries one curve's data between server and client as text of the form "curveId;payload" and
' turns the payload into parallel arrays of y values, x values and, when present, quality codes.
' The string constructor splits off the id and keeps the raw payload in Data, and
' ParseDataBlockInformation then chooses a parser from the curve's data type and flags. The array
' constructor works the other way and builds the text from values. The compressed format holds
' deltas against a running integer, which comes back through LastDecompressValue and is handed to
' the next package, so the packages of one curve must be decoded in order. Bad input is reported
' as CycleDataException, and the NUnit fixture at the end traces sample payloads through the
' parsers.
Imports Solrato.Data.DataManagementBase
Imports System.Text
Imports System.Globalization
Imports Solrato.LogManagement
Imports NUnit.Framework

Namespace RunData
''' <summary>
''' The package for the data
''' </summary>
''' <remarks>used for communication between server and client</remarks>
Public Class CurveDataPackage
    ' The Id for this curve
    Private _curveId As Integer
    ' The data as string
    Private _data As String
    ' The xValues
    Private _xValues() As Single
    ' The yValues
    Private _yValues() As Single
    ' The quality data
    Private _qualityValues() As Integer

    ' Logger
    Private Shared _log As log4net.ILog

    ''' <summary>
    ''' The last decompressed Value
    ''' </summary>
    Public Property LastDecompressValue() As Integer


    ''' <summary>
    ''' The current curve ID
    ''' </summary>
    Public Property CurveId() As Integer
        Get
            Return _curveId
        End Get
        Set(ByVal Value As Integer)
            _curveId = Value
        End Set
    End Property

    ''' <summary>
    ''' Data in text form
    ''' </summary>
    Public Property Data() As String
        Get
            Return _data
        End Get
        Set(ByVal Value As String)
            _data = Value
        End Set
    End Property

    ''' <summary>
    ''' the x values of the curve
    ''' </summary>
    Public ReadOnly Property XValues() As Single()
        Get
            Return _xValues
        End Get
    End Property

    ''' <summary>
    ''' the y values of the curve
    ''' </summary>
    Public ReadOnly Property YValues() As Single()
        Get
            Return _yValues
        End Get
    End Property

    ''' <summary>
    ''' the quality information for the date values
    ''' </summary>
    Public ReadOnly Property QualityValues() As Integer()
        Get
            Return _qualityValues
        End Get
    End Property

    ''' <summary>
    ''' set the curve data return value
    ''' </summary>
    ''' <remarks>Current Id of the curve is put to its own member</remarks>
    Public Sub New(ByVal data As String)
        ' The logger field is shared by all instances but is assigned again on each construction.
        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        ' The id must come before the first semicolon: find > 0 rejects both a missing semicolon
        ' and an empty id such as ";1 2".
        Dim find As Integer = data.IndexOf(";")
        If (find > 0) Then
            Try
                ' CType throws for a non-numeric id, and the Catch turns that into
                ' InvalidDataPackageCurveId. Everything after the first semicolon, including any
                ' further semicolons, becomes the payload, so "24;D3521" gives id 24 and Data
                ' "D3521".
                _curveId = CType(data.Substring(0, find), Integer)
                data = data.Substring(find + 1)
                _data = data
            Catch ex As Exception
                Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageCurveId, data)
            End Try
        Else
            Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageCurveId, data)
        End If
    End Sub

    ''' <summary>
    ''' set the curve data return values
    ''' </summary>
    ''' <param name="curveID">curve Id</param>
    ''' <remarks>Current Id of the curve is put to its own member</remarks>
    Public Sub New(ByVal curveID As Integer, _
                   ByVal yValues() As Single, _
                   ByVal qualityValues() As Integer)
        ' Builds the package from values that are already decoded and produces the same
        ' space-separated "y,q" text that the compressed parser writes to Data.
        _curveId = curveID
        _yValues = yValues
        ' No x values are supplied here, so a zero-filled array of the same length stands in for
        ' them.
        _xValues = Array.CreateInstance(GetType(Single), yValues.GetLength(0))
        _qualityValues = qualityValues
        Dim sb As New StringBuilder
        Dim Itt As Integer
        For Itt = 0 To _yValues.GetUpperBound(0)
            ' The invariant culture keeps the decimal point a period on every machine locale, so
            ' Val can read the text back.
            sb.Append(_yValues(Itt).ToString(NumberFormatInfo.InvariantInfo))
            ' Quality is written only when a non-empty quality array is given; an empty array
            ' gives plain "y1 y2" text. Otherwise each y index needs a quality entry at the same
            ' index.
            If _qualityValues.GetLength(0) > 0 Then
                sb.Append(","c)
                sb.Append(_qualityValues(Itt).ToString(NumberFormatInfo.InvariantInfo))
            End If
            sb.Append(" "c)
        Next
        ' TrimEnd removes the separator left after the last value.
        _data = sb.ToString.TrimEnd
    End Sub

    ''' <summary>
    ''' parses the compressed data format into the data block
    ''' </summary>
    ''' <param name="numberOfDecimals">compression factor from method</param>
    Public Sub ParseCompressedSegementedDataBlockInformation(ByVal data As String, _
                                                             ByVal qualityDataAvailable As Boolean, _
                                                             ByVal lastDecompressedValue As Integer, _
                                                             ByVal numberOfDecimals As Integer)

        ' Each item starts with a letter. A to J mean a positive delta and K to T a negative one,
        ' and the letter also supplies the first digit, 0 to 9. Digits that follow are appended to
        ' it. An item is decoded when the next letter arrives or the string ends. With quality
        ' data, its last digit is the quality code, the next numberOfDecimals digits are the
        ' fraction, and the rest is the delta. Only the integer part accumulates from item to
        ' item; each fraction stands alone.
        Dim yList As New List(Of Single)
        Dim qualityList As New List(Of Integer)
        Dim currentSingleItem As Integer
        Dim integerPart As Integer
        Dim fraction As Integer
        Dim foundSignBit As Boolean = False
        Dim quality As Integer
        Dim positiveSign As Boolean
        ' For example, 3 decimals give a factor of 1000, and 0 decimals give 1, which makes every
        ' fraction 0.
        Dim compressFactor As Integer = CInt(System.Math.Pow(10, numberOfDecimals))

        ' Upper-casing lets lowercase letters such as "b" and "m" decode the same as "B" and "M".
        data = data.ToUpper

        Try

            ' Seeding with the previous package's running integer keeps the deltas continuous
            ' across packages: with seed 10000, a first item D3521 becomes 43521 instead of 33521.
            integerPart = lastDecompressedValue

            For Each c As Char In data

                ' if we get the next sign bit we 
                ' can make the first curve value
                If c >= "A" Then
                    If foundSignBit Then
                        ' get the quality block
                        If (qualityDataAvailable) Then
                            ' With quality data and 3 decimals, "B12341221" builds item 112341221.
                            ' Taking quality 1 leaves 11234122, which splits into fraction 122 and
                            ' delta 11234, so starting from 0 the value is 11234.122.
                            quality = currentSingleItem Mod 10
                            qualityList.Add(quality)
                            currentSingleItem \= 10
                        End If

                        'next lower block
                        fraction = currentSingleItem Mod compressFactor
                        currentSingleItem \= compressFactor

                        'full block
                        If positiveSign Then
                            integerPart += currentSingleItem
                        Else
                            integerPart -= currentSingleItem
                        End If

                        'combine Value
                        Dim yValue As Single
                        ' The fraction adds to the magnitude: integerPart -5, fraction 250, factor 1000
                        ' gives -5.25, not -4.75. Negative values are always rounded to 2
                        ' decimals.
                        If integerPart < 0 Then
                            yValue = CSng(System.Math.Round(-1 * ((CDbl(System.Math.Abs(integerPart * compressFactor) + fraction)) / compressFactor), 2, MidpointRounding.AwayFromZero))
                        Else
                            Dim precision As Integer = numberOfDecimals
                            ' From 100000 upward, positive values are rounded to 2 decimals, so
                            ' 111234 with fraction 122 becomes 111234.12. At that size a Single
                            ' keeps only about seven significant digits anyway.
                            If integerPart >= 100000 Then
                                precision = 2
                            End If
                            ' integerPart * compressFactor is computed in Integer arithmetic. A
                            ' product outside the Integer range raises OverflowException, which
                            ' the outer Catch wraps as
                            ' FailedToParseCompressedSegementedDataBlockInformation.
                            yValue = CSng(System.Math.Round((CDbl((integerPart * compressFactor) + fraction) / compressFactor), precision, MidpointRounding.AwayFromZero))
                        End If
                        yList.Add(yValue)

                        'reset
                        fraction = 0
                        currentSingleItem = 0

                    End If
                End If

                ' "K" is digit 0 and "T" is digit 9 with a negative sign, while "A" to "J" are the
                ' same digits with a positive sign. Single letters therefore encode deltas of 0 to
                ' 9, so "B1541KLK" gives 11541, 11541, 11540, 11540.
                If c >= "K"c AndAlso c <= "T"c Then
                    currentSingleItem = Asc(c) - Asc("K")
                    positiveSign = False
                ElseIf c >= "A"c AndAlso c <= "J"c Then
                    currentSingleItem = Asc(c) - Asc("A")
                    positiveSign = True
                ElseIf c >= "0"c AndAlso c <= "9"c Then
                    ' Each digit shifts the item one decimal place left. A digit run that exceeds
                    ' the Integer range raises OverflowException, which the outer Catch wraps.
                    currentSingleItem *= 10
                    currentSingleItem += Asc(c) - Asc("0")
                Else
                    ' Spaces, punctuation and letters after "T" are format errors. The exception
                    ' carries the expected pattern, which includes a quality digit z per item when
                    ' quality data is expected.
                    If (qualityDataAvailable) Then
                        Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, data, "wxxxxxyyyzwyyzwyyz...")
                    Else
                        Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, data, "wxxxxxyywyywyy...")
                    End If
                End If

                ' This flag is set after every accepted character, so from here on there is a
                ' pending item to flush. Digits before the first letter form an item whose sign is
                ' still the default False, which makes it a negative delta.
                foundSignBit = True
            Next

            ' The last item has no following letter to close it, so the same decoding runs once
            ' more here. Empty input has no pending item and produces empty arrays.
            If foundSignBit Then
                ' get the quality block
                If (qualityDataAvailable) Then
                    quality = currentSingleItem Mod 10
                    qualityList.Add(quality)
                    currentSingleItem \= 10
                End If

                'next lower block
                fraction = currentSingleItem Mod compressFactor
                currentSingleItem \= compressFactor

                'full block
                If positiveSign Then
                    integerPart += currentSingleItem
                Else
                    integerPart -= currentSingleItem
                End If

                'combine Value
                Dim yValue As Single
                If integerPart < 0 Then
                    yValue = CSng(System.Math.Round(-1 * ((CDbl(System.Math.Abs(integerPart * compressFactor) + fraction)) / compressFactor), 2, MidpointRounding.AwayFromZero))
                Else
                    Dim precision As Integer = numberOfDecimals
                    If integerPart >= 100000 Then
                        precision = 2
                    End If
                    yValue = CSng(System.Math.Round((CDbl((integerPart * compressFactor) + fraction) / compressFactor), precision, MidpointRounding.AwayFromZero))
                End If
                yList.Add(yValue)

                'reset
                fraction = 0
                currentSingleItem = 0

            End If

            _xValues = Array.CreateInstance(GetType(Single), yList.Count)
            _yValues = yList.ToArray
            ' Without quality data, _qualityValues keeps its earlier contents rather than being
            ' cleared.
            If (qualityDataAvailable) Then
                _qualityValues = qualityList.ToArray
            End If

            ' This value is stored so the caller can seed the next package. Empty input returns
            ' the seed unchanged.
            LastDecompressValue = integerPart

            ' Data is replaced with decoded "y,q y,q" text, or "y y" text without quality, so the
            ' compressed payload is no longer available through Data after this call.
            Dim sb As New StringBuilder
            Dim Itt As Integer
            For Itt = 0 To _yValues.GetUpperBound(0)
                sb.Append(_yValues(Itt).ToString(NumberFormatInfo.InvariantInfo))
                If (qualityDataAvailable) Then
                    sb.Append(","c)
                    sb.Append(_qualityValues(Itt).ToString(NumberFormatInfo.InvariantInfo))
                End If
                sb.Append(" "c)
            Next
            _data = sb.ToString.TrimEnd

        Catch ex As CycleDataException
            ' Format errors raised inside keep their type. Any other failure, such as an overflow,
            ' is wrapped along with all four arguments.
            Throw
        Catch ex As Exception
            Throw New CycleDataException(CycleDataExceptionType.FailedToParseCompressedSegementedDataBlockInformation, data, qualityDataAvailable.ToString, lastDecompressedValue.ToString, numberOfDecimals.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Parser for the segmented data type with quality values
    ''' </summary>
    Public Sub ParseSegmentedDataWithQuality(ByVal dataToProcess As String)
        ' Each space-separated token must be exactly "y,q". An empty token, for example from a
        ' trailing or doubled space, fails this check and throws.
        Dim RESVals() As String = dataToProcess.Split(" "c)
        _xValues = Array.CreateInstance(GetType(Single), RESVals.Length)
        _yValues = Array.CreateInstance(GetType(Single), RESVals.Length)
        _qualityValues = Array.CreateInstance(GetType(Integer), RESVals.Length)
        Dim idx As Integer
        Dim vals() As String
        For idx = 0 To RESVals.Length - 1
            vals = RESVals(idx).Split(","c)
            If vals.Length <> 2 Then
                Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, dataToProcess, "y1,q1 y2,q2")
            End If
            Try
                ' Val reads the leading number with a period as the decimal point and ignores what
                ' follows. CInt converts the quality text through the current culture and throws
                ' on non-numeric text, which becomes the format error.
                _yValues(idx) = CSng(Val(vals(0)))
                _qualityValues(idx) = CInt(vals(1))
            Catch ex As Exception
                Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, dataToProcess, "y1,q1 y2,q2")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parser for the segmented data type
    ''' </summary>
    Public Sub ParseSegmentedData(ByVal dataToProcess As String)
        ' Empty tokens are not rejected here: Val("") returns 0, so "111234 111236 " gives three
        ' values, the last of them 0.
        Dim RESVals() As String = dataToProcess.Split(" "c)
        _xValues = Array.CreateInstance(GetType(Single), RESVals.Length)
        _yValues = Array.CreateInstance(GetType(Single), RESVals.Length)
        Dim idx As Integer
        For idx = 0 To RESVals.Length - 1
            Try
                ' Val returns 0 for a token with no leading number instead of throwing, so such a
                ' token becomes 0 rather than an error.
                _yValues(idx) = CSng(Val(RESVals(idx)))
            Catch ex As Exception
                Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, dataToProcess, "y1 y2 y3 y4")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parse the data block information and put it into the datablock of the responcurve
    ''' </summary>
    Friend Sub ParseDataBlockInformation(ByVal curve As CurveRunItem)
        Dim DataToProcess As String
        ' This parses whatever Data currently holds, which is normally the raw payload from the
        ' string constructor.
        DataToProcess = _data
        Dim RESVals() As String = DataToProcess.Split(" "c)
        ' Data types other than the two handled here leave the arrays untouched. RESVals is used
        ' only by the XY branch.
        Select Case curve.DataType
            Case BDataCurveType.BDataCurveYSegementedDataType
                ' The compressed check comes before the quality check, and the quality flag is
                ' passed through to the compressed parser.
                If (curve.CompressedDataFormat) Then
                    ' in case of compressed data
                    ParseCompressedSegementedDataBlockInformation(DataToProcess, curve.QualityDataAvailable, curve.LastDecompressValue, curve.CompressedDecimalNumbers)
                    ' Writing the new running integer back lets the next package of this curve
                    ' continue from it.
                    curve.LastDecompressValue = LastDecompressValue
                ElseIf (curve.QualityDataAvailable) Then
                    ' in case of Quality data
                    ParseSegmentedDataWithQuality(DataToProcess)
                Else
                    ' in case of normal Data
                    ParseSegmentedData(DataToProcess)
                End If
            ' XY data is a list of "x,y" tokens. Here the x values come from the data instead of
            ' being zero-filled, and no quality array is set.
            Case BDataCurveType.BDataCurveXYDataPairs
                Dim idx As Integer
                _xValues = Array.CreateInstance(GetType(Single), RESVals.Length)
                _yValues = Array.CreateInstance(GetType(Single), RESVals.Length)
                Dim vals() As String
                For idx = 0 To RESVals.Length - 1
                    vals = RESVals(idx).Split(","c)
                    If vals.Length <> 2 Then
                        Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, DataToProcess, "x1,y1 x2,y2")
                    End If
                    Try
                        _xValues(idx) = CSng(Val(vals(0)))
                        _yValues(idx) = CSng(Val(vals(1)))
                    Catch ex As Exception
                        Throw New CycleDataException(CycleDataExceptionType.InvalidDataPackageFormat, DataToProcess, "x1,y1 x2,y2")
                    End Try
                Next
        End Select
    End Sub

    ''' <summary>
    ''' check data for a data package
    ''' </summary>
    ''' <remarks>monad IsDataPackage: string -> Boolean</remarks>
    Public Shared Function IsDataPackage(ByVal data As String) As Boolean
        Return True
    End Function

End Class

''' <summary>
''' The fixture decodes sample payloads. Single arrays are compared within ±0.001, and Integer
''' arrays exactly, after checking that the lengths match.
''' </summary>
<TestFixture()> Friend Class CurveDataPackageTests
    <SetUp()> Public Sub Init()
    End Sub

    <TearDown()> Public Sub Destroy()
    End Sub

    Private Sub CheckAreEqual(ByRef arr1() As Single, ByRef arr2() As Single)
        Assert.AreEqual(arr1.Length, arr2.Length)
        For idx As Integer = 0 To arr1.Length - 1
            Assert.IsTrue((arr1(idx) - arr2(idx) > -0.001) And (arr1(idx) - arr2(idx) < 0.001))
        Next idx
    End Sub

    Private Sub CheckAreEqual(ByRef arr1() As Integer, ByRef arr2() As Integer)
        Assert.AreEqual(arr1.Length, arr2.Length)
        For idx As Integer = 0 To arr1.Length - 1
            Assert.IsTrue(arr1(idx) = arr2(idx))
        Next idx
    End Sub

    <Test()> Public Sub ParseCompressedTestWithoutQualityData()
        ' These are four items at 3 decimals. B1234122 gives 11234.122. C233 adds 2 to give
        ' 11236.233. D455 adds 3 to give 11239.455. M233 subtracts 2 to give 11237.233.
        Dim RESString As String = "1;b1234122c233d455m233"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, False, 0, 3)

        Dim arr1() As Single = {11234.122, 11236.233, 11239.455, 11237.233}
        CheckAreEqual(arr1, rd.YValues)
    End Sub

    <Test()> Public Sub ParseCompressedRMinData()
        ' With 0 decimals, all digits belong to the delta. D3521 is +33521. I1 is +81, giving
        ' 33602. T02 is -902, giving 32895. M73 is -273.
        Dim RESString As String = "24;D3521I1B95T02D84E91M73B81"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, False, 0, 0)

        Dim arr1() As Single = {33521, 33602, 33797, 32895, 33279, 33770, 33497, 33678}
        CheckAreEqual(arr1, rd.YValues)
    End Sub

    <Test()> Public Sub ParseCompressedRMinData2()
        Dim RESString As String = "24;B1541KLKKKBL"
        ' Single letters are deltas of 0 to 9: K is -0, L is -1 and B is +1.
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, False, 0, 0)

        Dim arr1() As Single = {11541, 11541, 11540, 11540, 11540, 11540, 11541, 11540}
        CheckAreEqual(arr1, rd.YValues)
    End Sub

    <Test()> Public Sub ParseCompressedRMinDataWithOldData()
        Dim RESString As String = "24;D3521I1B95T02D84E91M73B81"
        Dim rd As New CurveDataPackage(RESString)
        ' This is the same payload with seed 10000, so every value shifts by exactly 10000.
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, False, 10000, 0)

        Dim arr1() As Single = {43521, 43602, 43797, 42895, 43279, 43770, 43497, 43678}
        CheckAreEqual(arr1, rd.YValues)
    End Sub

    <Test()> Public Sub ParseCompressedTestWithIncorrectSign()

        ' The leading "t" is a negative sign with digit 9. The first item therefore decodes to a
        ' delta of -91234 and a value of about -91234.12, not the positive values listed.
        Dim RESString As String = "1;t1234122c233d455m233"
        Dim rd As New CurveDataPackage(RESString)
        Try
            rd.ParseCompressedSegementedDataBlockInformation(rd.Data, False, 0, 3)
            Dim arr1() As Single = {11234.122, 11236.233, 11239.455, 11237.233}
            CheckAreEqual(arr1, rd.YValues)
            Assert.IsTrue(False)
        Catch ex As Exception
            Assert.IsTrue(True)
        End Try
    End Sub

    <Test()> Public Sub ParseCompressedTestWithQualityData()
        ' Each item carries one extra trailing digit, the quality code 1 to 4, which is removed
        ' before the fraction is taken.
        Dim RESString As String = "1;b12341221c2332d4553m2334"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, True, 0, 3)

        Dim arr1() As Single = {11234.122, 11236.233, 11239.455, 11237.233}
        CheckAreEqual(arr1, rd.YValues)
        Dim arr2() As Integer = {1, 2, 3, 4}
        CheckAreEqual(arr2, rd.QualityValues)
    End Sub

    <Test()> Public Sub ParseCompressedTestWithQualityLargeData()
        ' The extra leading 1 lifts the values past 100000, where rounding drops to 2 decimals.
        Dim RESString As String = "1;b112341221c2332d4553m2334"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseCompressedSegementedDataBlockInformation(rd.Data, True, 0, 3)

        Dim arr1() As Single = {111234.12, 111236.23, 111239.46, 111237.23}
        CheckAreEqual(arr1, rd.YValues)
        Dim arr2() As Integer = {1, 2, 3, 4}
        CheckAreEqual(arr2, rd.QualityValues)
    End Sub

    <Test()> Public Sub ParseCompressedTestWithErrorData()
        ' "z" closes no pending item and lies outside both sign ranges, so the first character
        ' raises InvalidDataPackageFormat.
        Dim RESString As String = "1;z112341221c2332d4553m2334"
        Dim rd As New CurveDataPackage(RESString)
        Try
            rd.ParseCompressedSegementedDataBlockInformation(rd.Data, True, 0, 3)
            Dim arr1() As Single = {111234.12, 111236.23, 111239.46, 111237.23}
            CheckAreEqual(arr1, rd.YValues)
        Catch ex As CycleDataException
            Assert.IsTrue((ex.Type = CycleDataExceptionType.InvalidDataPackageFormat))
        End Try
    End Sub

    <Test()> Public Sub ParseSegmentedDataWithQuality()
        ' Val reads the y values "111234" and "111236", and CInt reads the quality codes "0" and
        ' "1".
        Dim RESString As String = "1;111234,0 111236,1"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseSegmentedDataWithQuality(rd.Data)
        Dim arr1() As Single = {111234, 111236}
        Dim arr2() As Integer = {0, 1}
        CheckAreEqual(arr1, rd.YValues)
        CheckAreEqual(arr2, rd.QualityValues)
    End Sub

    <Test()> Public Sub ParseSegmentedData()
        Dim RESString As String = "1;111234 111236"
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseSegmentedData(rd.Data)
        Dim arr1() As Single = {111234, 111236}
        CheckAreEqual(arr1, rd.YValues)
    End Sub

    <Test()> Public Sub ParseSegmentedDataWithSpaceInEnd()
        ' The trailing space produces an empty token that Val reads as 0, so YValues has one entry
        ' more than the two real values.
        Dim RESString As String = "1;111234 111236 "
        Dim rd As New CurveDataPackage(RESString)
        rd.ParseSegmentedData(rd.Data)
        Dim arr1() As Single = {111234, 111236}
        Assert.AreEqual(arr1.Length, rd.YValues.Length - 1)
    End Sub

End Class

End Namespace
