' Holds the settings used to read a dip and fills them from an instrument over two COM link
' controls. When the spot map link connects, the Connection handler probes the detector type link
' for config entries to choose the processing unit. It then queues "config processing_unit", and
' the Stdout handler answers that reply by queuing more config queries. As the replies arrive, the
' Stdout handler stores each value and builds the spot map table, either from spotmap lines
' (SPRAC) or through ChangeBinning and AddSpotMapRows (other units). Connection and exit-code
' events share one fetch state and raise StateChanged with each change. GetCommando turns the
' settings into instrument commands, and Clone and EqualsTo copy and compare settings.
Option Strict On
Option Explicit On


Imports AxBCOMLNKLib
''' <summary>
''' The DipSettings class, containing all information needed to read a dip.
''' </summary>
''' <remarks>Klass</remarks>
<CLSCompliant(False)> Public Class DipSettings
    Implements System.ICloneable

#Region "Constants"
    ''' <summary>
    ''' Every integer setting initialised with this value below still holds -1 until an instrument
    ''' reply or a caller assigns it.
    ''' </summary>
    Public Const NonValidValue As Integer = -1
#End Region

#Region "Members"
    ''' <summary>
    ''' Delegate declaration.
    ''' </summary>
    ''' <remarks>Medlemsvariabel</remarks>
    Public Delegate Sub StateChangedEventHandler(ByVal state As FetchState)
    ''' <summary>
    ''' Event declaration.
    ''' </summary>
    ''' <remarks>Medlemsvariabel</remarks>
    Public Event StateChanged As StateChangedEventHandler

    'Flowcells
    'Records of sequence
    Private _spotMapTable As ArrayList
    ''' <summary>
    ''' Both selection lists start empty in the constructor. Clone gives the copy its own lists of
    ''' element clones, so editing a copy's list does not reach the original.
    ''' </summary>
    Private _rowSelections As List(Of CurveSelection)
    Private _pixelSelections As List(Of CurveSelection)

    ' Singel Row or more then one row selected in hit map
    ' true = singlerow,
    ' false = more then one row
    Private _singleRowSelection As Boolean
    Private _singlePixelSelection As Boolean
    Private _readMode As ReadMode
    Private _readFormat As ReadFormat
    ''' <summary>
    ''' Its Connection, Stdout and Exitcode events drive the whole read through the Handles methods
    ''' below, hooked when the constructor assigns the field.
    ''' </summary>
    Private WithEvents _spotMapLink As AxBCOMLNKLib.AxBComLnk

    Private _adCutLimit As Integer = NonValidValue
    Private _detectorRowMin As Integer = NonValidValue
    Private _detectorRowMax As Integer = NonValidValue
    Private _logicalRowMin As Integer = NonValidValue
    Private _logicalRowMax As Integer = NonValidValue
    Private _detectorPixelMin As Integer = NonValidValue
    Private _detectorPixelMax As Integer = NonValidValue
    Private _adCycle As Integer = NonValidValue
    Private _adRowWidth As Integer = NonValidValue
    ''' <summary>
    ''' The binning actually applied. Assigning AdRowWidth resets it to the instrument width,
    ''' ChangeBinning overrides it, and GetLogicalRow reads it.
    ''' </summary>
    Private _adRowWidthToUse As Integer = NonValidValue
    Private _adScans As Integer = NonValidValue
    Private _adExpTime As Integer = NonValidValue
    Private _gainSelect As Integer = NonValidValue
    Private _sampleAndHold As Integer = NonValidValue
    Private _ledLastCurrent As Integer = NonValidValue
    Private _defaultLedLastCurrent As Integer = NonValidValue
    Private _amplification As Integer = NonValidValue
    Private _setFPGA As Integer = NonValidValue
    Private _temporaryLedLastCurrent As Integer = NonValidValue
    Private _subRows As String
    ''' <summary>
    ''' Builds the command lists and the row mapping for GetCommando and GetLogicalRow, and is
    ''' handed this object so it can read these settings.
    ''' </summary>
    Private _IMSEHelper As IMSEDetector = New IMSEDetector
    ''' <summary>
    ''' Counted from ';'-separated stdout lines rather than read from a single config entry; see the
    ''' last branch of the Stdout handler.
    ''' </summary>
    Private _pixels As Integer
    ''' <summary>
    ''' Empty until the Connection handler probes the instrument. After that it is "SPRAC", "T200"
    ''' or "SOLRATO3D", and the Stdout handler branches on it.
    ''' </summary>
    Private _processingUnit As String = ""
    ''' <summary>
    ''' Used only for the blocking probes in InstrumentHasConfigEntry. It is put on the spot map
    ''' link's COM port once that link is on.
    ''' </summary>
    Private WithEvents _detectorTypeComLink As AxBCOMLNKLib.AxBComLnk
    Private _groupedRowsSingel As Integer
    Private _groupedRowsGrouped As Integer
    Private _selectedRowMode As Integer

    ''' <summary>
    ''' Changed only in the link event handlers, each time together with raising StateChanged with
    ''' the same value.
    ''' </summary>
    Private _fetchState As FetchState = FetchState.OffLine

    Private _ownerForm As Windows.Forms.Form

    ''' <summary>
    ''' In DetectorMode, the detector_row_range reply also queues a "rawdata -u" read starting at
    ''' DetectorRowMin.
    ''' </summary>
    Private _initMode As InitMode

    Private _adConverters As Integer

    ''' <summary>
    ''' Text entries from the calib_rows reply, split on commas with no trimming. AddBobSpotMapRows
    ''' matches them as exact text, and AddSpotMapRows converts them with CInt.
    ''' </summary>
    Private _calibRows() As String

    ''' <summary>
    ''' Set during connection from the E118ver probe, only when the unit is T200. It caps
    ''' AdConverters in the ad_count branch.
    ''' </summary>
    Private _imseDetector As Boolean
#End Region

#Region "Properties"
    Public Property TemporaryLedLastCurrent() As Integer
        Get
            Return _temporaryLedLastCurrent
        End Get
        Set(ByVal Value As Integer)
            _temporaryLedLastCurrent = Value
        End Set
    End Property

    Public Property ImseDetector() As Boolean
        Get
            Return _imseDetector
        End Get
        Set(ByVal Value As Boolean)
            _imseDetector = Value
        End Set
    End Property

    Public Property SubRows() As String
        Get
            Return _subRows
        End Get
        Set(ByVal Value As String)
            _subRows = Value
        End Set
    End Property

    Public Property Pixels() As Integer
        Get
            Return _pixels
        End Get
        Set(ByVal Value As Integer)
            _pixels = Value
        End Set

    End Property

    Public Property ProcessingUnit() As String
        Get
            Return _processingUnit
        End Get
        Set(ByVal Value As String)
            _processingUnit = Value
        End Set
    End Property
    Public Property GroupedRowsSingel() As Integer
        Get
            Return _groupedRowsSingel
        End Get
        Set(ByVal Value As Integer)
            _groupedRowsSingel = Value
        End Set
    End Property
    Public Property GroupedRowsGrouped() As Integer
        Get
            Return _groupedRowsGrouped
        End Get
        Set(ByVal Value As Integer)
            _groupedRowsGrouped = Value
        End Set
    End Property
    Public Property SelectedRowMode() As Integer
        Get
            Return _selectedRowMode
        End Get
        Set(ByVal Value As Integer)
            _selectedRowMode = Value
        End Set
    End Property

    ''' <summary>
    ''' SpotMapTable
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property SpotMapTable() As ArrayList
        Get
            Return _spotMapTable
        End Get
        Set(ByVal Value As ArrayList)
            _spotMapTable = Value
        End Set
    End Property

    Public Property CalibRows() As String()
        Get
            Return _calibRows
        End Get
        Set(ByVal Value As String())
            _calibRows = Value
        End Set
    End Property

    Public Property CurrentRowSelections() As List(Of CurveSelection)
        Get
            Return _rowSelections
        End Get
        Set(ByVal value As List(Of CurveSelection))
            _rowSelections = value
        End Set
    End Property

    Public Property PixelSelections() As List(Of CurveSelection)
        Get
            Return _pixelSelections
        End Get
        Set(ByVal value As List(Of CurveSelection))
            _pixelSelections = value
        End Set
    End Property

    ''' <summary>
    ''' SingleRowSelection
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SingleRowSelection() As Boolean
        Get
            Return _singleRowSelection
        End Get
        Set(ByVal Value As Boolean)
            _singleRowSelection = Value
        End Set
    End Property

    Public Property SinglePixelSelection() As Boolean
        Get
            Return _singlePixelSelection
        End Get
        Set(ByVal Value As Boolean)
            _singlePixelSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' ReadMode
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property ReadMode() As ReadMode
        Get
            Return _readMode
        End Get
        Set(ByVal Value As ReadMode)
            _readMode = Value
        End Set
    End Property

    ''' <summary>
    ''' ReadFormat
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ReadFormat() As ReadFormat
        Get
            Return _readFormat
        End Get
        Set(ByVal value As ReadFormat)
            _readFormat = value
        End Set
    End Property

    ''' <summary>
    ''' SpotMapLink
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SpotMapLink() As AxBCOMLNKLib.AxBComLnk
        Get
            Return _spotMapLink
        End Get
    End Property
    ''' <summary>
    ''' DetectorRowMin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DetectorRowMin() As Integer
        Get
            Return _detectorRowMin
        End Get
        Set(ByVal Value As Integer)
            _detectorRowMin = Value
        End Set
    End Property

    ''' <summary>
    ''' SetFPGA
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SetFPGA() As Integer
        Get
            Return _setFPGA
        End Get
        Set(ByVal Value As Integer)
            _setFPGA = Value
        End Set
    End Property

    ''' <summary>
    ''' DetectorRowMax
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property DetectorRowMax() As Integer
        Get
            Return _detectorRowMax
        End Get
        Set(ByVal Value As Integer)
            _detectorRowMax = Value
        End Set
    End Property

    ''' <summary>
    ''' Amplification
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Amplification() As Integer
        Get
            Return _amplification
        End Get
        Set(ByVal Value As Integer)
            _amplification = Value
        End Set
    End Property

    ''' <summary>
    ''' DetectorPixelMin
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property DetectorPixelMin() As Integer
        Get
            Return _detectorPixelMin
        End Get
        Set(ByVal Value As Integer)
            _detectorPixelMin = Value
        End Set
    End Property

    ''' <summary>
    ''' DetectorPixelMax
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property DetectorPixelMax() As Integer
        Get
            Return _detectorPixelMax
        End Get
        Set(ByVal Value As Integer)
            _detectorPixelMax = Value
        End Set
    End Property

    ''' <summary>
    ''' AdCutLimit
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AdCutLimit() As Integer
        Get
            Return _adCutLimit
        End Get
        Set(ByVal Value As Integer)
            _adCutLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' AdCycle
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AdCycle() As Integer
        Get
            Return _adCycle
        End Get
        Set(ByVal Value As Integer)
            _adCycle = Value
        End Set
    End Property

    ''' <summary>
    ''' AdRowWidth
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AdRowWidth() As Integer
        Get
            Return _adRowWidth
        End Get
        Set(ByVal Value As Integer)
            _adRowWidth = Value
            ' Keeps AdRowWidthToUse in step with each new instrument width, so any binning chosen
            ' earlier through ChangeBinning is dropped when AdRowWidth is assigned.
            AdRowWidthToUse = Value
        End Set
    End Property

    ''' <summary>
    ''' AdRowWidthToUse
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AdRowWidthToUse() As Integer
        Get
            Return _adRowWidthToUse
        End Get
        Set(ByVal Value As Integer)
            _adRowWidthToUse = Value
        End Set
    End Property

    ''' <summary>
    ''' AdScans
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property AdScans() As Integer
        Get
            Return _adScans
        End Get
        Set(ByVal Value As Integer)
            _adScans = Value
        End Set
    End Property


    ''' <summary>
    ''' SampleAndHold
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property SampleAndHold() As Integer
        Get
            Return _sampleAndHold
        End Get
        Set(ByVal Value As Integer)
            _sampleAndHold = Value
        End Set
    End Property

    ''' <summary>
    ''' GainSelect
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Attribut</remarks>
    Public Property GainSelect() As Integer
        Get
            Return _gainSelect
        End Get
        Set(ByVal Value As Integer)
            _gainSelect = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the expected exposure time.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AdExpTime() As Integer
        Get
            Return _adExpTime
        End Get
        Set(ByVal Value As Integer)
            _adExpTime = Value
        End Set
    End Property

    Public Property LedLastCurrent() As Integer
        Get
            Return _ledLastCurrent
        End Get
        Set(ByVal Value As Integer)
            _ledLastCurrent = Value
        End Set
    End Property

    Public Property DefaultLedLastCurrent() As Integer
        Get
            Return _defaultLedLastCurrent
        End Get
        Set(ByVal Value As Integer)
            _defaultLedLastCurrent = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, because the state only changes through the link event handlers.
    ''' </summary>
    Public ReadOnly Property FetchStateOnData() As FetchState
        Get
            Return _fetchState
        End Get
    End Property

    Public Property AdConverters() As Integer
        Get
            Return _adConverters
        End Get
        Set(ByVal Value As Integer)
            _adConverters = Value
        End Set
    End Property

    Public Property LogicalRowMin() As Integer
        Get
            Return _logicalRowMin
        End Get
        Set(ByVal Value As Integer)
            _logicalRowMin = Value
        End Set
    End Property

    Public Property LogicalRowMax() As Integer
        Get
            Return _logicalRowMax
        End Get
        Set(ByVal Value As Integer)
            _logicalRowMax = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Konstruktor</remarks>
    Public Sub New(ByRef spotmapLink As AxBCOMLNKLib.AxBComLnk, ByRef detectorTypeLink As AxBCOMLNKLib.AxBComLnk, ByVal ownerForm As Windows.Forms.Form, ByVal initMode As InitMode)
        ' Starts in IfcRows mode, with an empty table and empty selection lists and both
        ' single-selection flags set. The two links are kept as references to the caller's
        ' controls.
        Me.ReadMode = ReadMode.IfcRows
        _initMode = initMode
        _ownerForm = ownerForm
        _spotMapLink = spotmapLink
        _spotMapLink.ComPort = ComPort
        _detectorTypeComLink = detectorTypeLink

        _spotMapTable = New ArrayList
        _rowSelections = New List(Of CurveSelection)
        _pixelSelections = New List(Of CurveSelection)
        _singleRowSelection = True
        _singlePixelSelection = True

    End Sub
#End Region

#Region "Public Methods"
    Public Function EqualsTo(ByVal compareDipsettings As DipSettings) As Boolean
        ' Compares only these nine settings plus each spot map row's Selected flag. Other
        ' settings, such as AdScans, LedLastCurrent or the selection lists, do not affect the
        ' result. And evaluates every operand, and a Nothing argument throws
        ' NullReferenceException.
        If Me.AdCutLimit = compareDipsettings.AdCutLimit And _
            Me.ReadMode = compareDipsettings.ReadMode And _
            Me.ReadFormat = compareDipsettings.ReadFormat And _
            Me.DetectorRowMin = compareDipsettings.DetectorRowMin And _
            Me.DetectorRowMax = compareDipsettings.DetectorRowMax And _
            Me.Pixels = compareDipsettings.Pixels And _
            Me.SelectedRowMode = compareDipsettings.SelectedRowMode And _
            Me.DetectorPixelMin = compareDipsettings.DetectorPixelMin And _
            Me.DetectorPixelMax = compareDipsettings.DetectorPixelMax Then
            If SpotMapTable.Count = compareDipsettings.SpotMapTable.Count Then
                For index As Integer = 0 To SpotMapTable.Count - 1 Step 1
                    ' Rows are compared pairwise by position, so two tables with the same
                    ' selections in a different order compare unequal.
                    If CType(SpotMapTable(index), RowData).Selected <> CType(compareDipsettings.SpotMapTable(index), RowData).Selected Then
                        Return False
                    End If
                Next
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone copies every field. The copy therefore shares the link controls, owner
        ' form, helper and CalibRows array with the original; only the three lists below are
        ' rebuilt.
        Dim copy As DipSettings = CType(Me.MemberwiseClone, DipSettings)

        'Hard coded list copy. Variable list shallow copy
        If Not _spotMapTable Is Nothing Then
            Dim copyList As New ArrayList
            For Each rowItem As RowData In _spotMapTable
                ' Each row is cloned, so changing Selected on a copy's row leaves the original's
                ' row untouched.
                copyList.Add(rowItem.Clone())
            Next
            copy.SpotMapTable = copyList
        End If

        If Not _rowSelections Is Nothing Then
            Dim copyRowSelection As New List(Of CurveSelection)
            For Each rowSelection As CurveSelection In _rowSelections
                copyRowSelection.Add(CType(rowSelection.Clone(), CurveSelection))
            Next
            copy._rowSelections = copyRowSelection
        End If

        If Not _pixelSelections Is Nothing Then
            Dim copyPixelSelection As New List(Of CurveSelection)
            For Each pixelSelection As CurveSelection In _pixelSelections
                copyPixelSelection.Add(CType(pixelSelection.Clone(), CurveSelection))
            Next
            copy._pixelSelections = copyPixelSelection
        End If

        Return copy
    End Function

    ''' <summary>
    ''' This method will generate the OS9 command that will read the dip data
    ''' </summary>
    ''' <returns>ArrayList containing the commando</returns>
    ''' <remarks>Metod</remarks>
    Public Function GetCommando(ByVal detectorMode As Boolean) As ArrayList
        Dim arCommando As ArrayList = New ArrayList
        ' IfcRows yields a single "rawdata m" command with the helper's flag appended. AllRows
        ' returns the helper's list for all rows and the three SelectedRows modes its list for
        ' selected rows, both without the empty check below. RowsDuringRun adds "rawdata C". Any
        ' other ReadMode leaves the list empty, so the check below throws
        ' FailedToGenerateCommando.
        Select Case ReadMode
            Case ReadMode.IfcRows
                arCommando.Add("rawdata m" + _IMSEHelper.GetCommandoFlag(Me))
                Return arCommando
            Case ReadMode.AllRows
                Return _IMSEHelper.GetRows(Me, True)
            Case ReadMode.SelectedRows1, ReadMode.SelectedRows2, ReadMode.SelectedRows3
                Return _IMSEHelper.GetRows(Me, False)
            Case ReadMode.RowsDuringRun
                arCommando.Add("rawdata C")
        End Select

        If arCommando.Count = 0 Then
            Throw New DipCheckException(DipCheckExceptionType.FailedToGenerateCommando)
        End If
        Return arCommando
    End Function

    Public Function GetLogicalRow(ByVal detectorRow As Integer) As Integer
        ' Passes AdRowWidthToUse, so the result follows the current binning rather than the
        ' instrument width.
        Return _IMSEHelper.GetLogicalRow(detectorRow, Me.AdRowWidthToUse)
    End Function

    ''' <summary>
    ''' method that changes the binning
    ''' </summary>
    ''' <param name="binning"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)> Public Sub ChangeBinning(ByVal binning As Integer)
        ' Logical rows are renumbered from 1, and the last one is the detector maximum divided by
        ' the binning, rounded down. DetectorRowMax 100 with binning 3 gives 100 / 3 = 33.33, so
        ' LogicalRowMax is 33. The binning must be nonzero: with 0 the quotient is infinite and
        ' CInt throws OverflowException.
        Me.LogicalRowMin = 1
        Me.LogicalRowMax = CInt(Math.Floor(Me.DetectorRowMax / binning))


        ' Must be set before AddSpotMapRows, whose calib-row mapping goes through GetLogicalRow
        ' and so reads this width. AdRowWidth itself is left unchanged.
        Me.AdRowWidthToUse = binning

        AddSpotMapRows()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Parses data from the instrument to create SpotMapTable
    ''' </summary>
    ''' <param name="data"></param>    
    ''' <remarks>Metod</remarks>
    Private Sub UpdateSpracSpotMapRow(ByVal data As String)

        ' Expects "<position> <spot text>" separated by a single space. The position minus one is
        ' the zero-based index into the table built by AddSpracSpotMapRows. A position outside the
        ' table throws ArgumentOutOfRangeException, which the Stdout handler catches and shows.
        Dim values() As String = (data).Split(" "c)

        'Get the row object we are about to modify
        'The detector-row
        Dim row As RowData = CType(Me._spotMapTable(CInt(values(0)) - 1), RowData)
        'Update the row object with new data
        row.SpotData = values(1)

        ' Spot text ending in L, in either case, marks a divider row: spot -1 and not selectable,
        ' with FlowCell not set here.
        If row.SpotData.ToUpper.EndsWith("L") Then
            'This row is a line-divider... no flowcells
            row.Spot = -1
            row.Selected = False
        Else
            'Calculate displayed logicaldata
            If CInt(row.SpotData) <= 5 Then
                'The first 5 row on the first flowcell
                row.Spot = CInt(row.SpotData)
                row.FlowCell = 1

            ElseIf CInt(row.SpotData) Mod 5 = 0 Then
                'Spot is 5,10,15....

                row.Spot = 5
                ' A multiple of five is the last spot of its cell, so 10 gives spot 5 in flow cell
                ' 10 \ 5 = 2. Without this branch, 10 would reach the Else branch as spot 10 mod 5
                ' = 0 in flow cell 3.
                row.FlowCell = CInt(row.SpotData) \ 5
            Else
                '1,2,3,4
                row.Spot = CInt(row.SpotData) Mod 5
                ' add +1 to flowcell because it starts from 0 when 13/5 div=2 
                row.FlowCell = (CInt(row.SpotData) \ 5) + 1
            End If
            ' Each numeric spot text makes the row selectable. For example, 13 becomes spot 3 in
            ' flow cell 3. Non-numeric text not ending in L makes CInt throw InvalidCastException
            ' before this point.
            row.Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Used to create SpotMapTable when Sprac processing_unit is used
    ''' </summary>
    ''' <param name="detectorRowMin"></param>
    ''' <param name="detectorRowMax"></param>
    ''' <remarks>Metod</remarks>
    Private Sub AddSpracSpotMapRows(ByVal detectorRowMin As Integer, ByVal detectorRowMax As Integer)
        Dim row As RowData

        ' Rebuilds the table from empty. UpdateSpracSpotMapRow finds rows by position, so
        ' positions line up only when the table starts empty.
        Me._spotMapTable.Clear()
        ' The range is inclusive: min 1 and max 64 give 64 rows. Each row starts at spot 0,
        ' unselected, until a spotmap line updates it by position.
        For detectorRow As Integer = detectorRowMin To detectorRowMax
            row = New RowData()
            row.Row = detectorRow
            row.Spot = 0
            row.Selected = False
            Me._spotMapTable.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Used to create SpotMapTable for SolratoOS9 processing_unit
    ''' </summary>
    ''' <param name="calibRows"></param>
    ''' <param name="detectorRowMin"></param>
    ''' <param name="detectorRowMax"></param>
    ''' <remarks>Metod</remarks>
    Public Sub AddBobSpotMapRows(ByVal calibRows As String(), ByVal detectorRowMin As Integer, ByVal detectorRowMax As Integer)
        Dim row As RowData

        ' Appends to the table without clearing it, so rows already in the table stay. Calib
        ' entries are matched as exact text: with calibRows {"12","20"}, row 20 is found at index
        ' 1 and becomes flow cell 2 and selectable.
        For detectorRow As Integer = detectorRowMin To detectorRowMax
            row = New RowData()
            row.Row = detectorRow
            row.Spot = 0
            'Set the flowcell info
            'The index of the calib-row + 1 will be the flowcell info
            If Array.IndexOf(calibRows, detectorRow.ToString) <> -1 Then
                row.FlowCell = Array.IndexOf(calibRows, detectorRow.ToString) + 1
                row.Selected = True
            Else
                'The row was not a flowcell... it cant be selected...
                row.Selected = False
            End If
            Me._spotMapTable.Add(row)
        Next
    End Sub

    Protected Sub AddSpotMapRows()

        ' Rebuilds the table for the logical row range set by ChangeBinning. CalibRows must
        ' already be set, since its Length sizes the index array below.
        SpotMapTable.Clear()

        'Find out where calib-rows are - use in the loop below!
        Dim calibRowIndexes(CalibRows.Length - 1) As Integer
        For index As Integer = 0 To calibRowIndexes.Length - 1 Step 1
            ' Calib rows are detector rows, so each is mapped to a logical row at the current
            ' binning, and the loop below compares in logical numbering. Each entry must be
            ' numeric text or CInt throws.
            calibRowIndexes(index) = Me.GetLogicalRow(CInt(CalibRows(index)))
        Next

        Dim row As RowData

        For logicalRow As Integer = Me.LogicalRowMin To Me.LogicalRowMax
            row = New RowData()
            row.Row = logicalRow
            row.Spot = 0

            'Set the flowcell info
            'The index of the calib-row + 1 will be the flowcell info
            If Array.IndexOf(calibRowIndexes, logicalRow) <> -1 Then
                ' If two calib rows map to the same logical row, IndexOf returns the first, so the
                ' row takes the lower flow cell number; index 0 gives flow cell 1.
                row.FlowCell = Array.IndexOf(calibRowIndexes, logicalRow) + 1
                row.Selected = True
            Else
                'The row was not a flowcell... it can't be selected...
                row.Selected = False
            End If
            SpotMapTable.Add(row)
        Next
    End Sub

    Private Function InstrumentHasConfigEntry(ByVal configEntry As String) As Boolean
        ' Clears earlier captured output so that only the reply to this query is searched.
        Me._detectorTypeComLink.CapturedStdout = ""
        Me._detectorTypeComLink.QueueSpawn = "config " + configEntry
        ' Waits while pumping the message loop, checking every 50 ms until the link is no longer
        ' busy, with at least one sleep. Other event handlers, including the spot map link's, can
        ' run during this wait.
        Do
            Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        Loop Until Not Me._detectorTypeComLink.Busy
        ' True when the entry name appears anywhere in the captured text, so any output line
        ' containing it counts. The Connection handler turns CtlCapture on around its probes.
        Return (Me._detectorTypeComLink.CapturedStdout.IndexOf(configEntry) <> -1)
    End Function

#End Region

#Region "Events"
    Private Sub _spotMapLink_Connection(ByVal sender As Object, ByVal e As _DBComLnkEvents_ConnectionEvent) Handles _spotMapLink.Connection
        Try
            ' Each link state sets _fetchState and raises StateChanged with the same value.
            ' Pending maps to Initiate, and Failed maps to InitiatingFailed.
            Select Case e.connection
                Case AxBCOMLNKLib.lnkConnection.lnkOff
                    _fetchState = FetchState.OffLine
                    RaiseEvent StateChanged(FetchState.OffLine)
                Case AxBCOMLNKLib.lnkConnection.lnkPending
                    _fetchState = FetchState.Initiate
                    RaiseEvent StateChanged(FetchState.Initiate)
                Case AxBCOMLNKLib.lnkConnection.lnkOn
                    _fetchState = FetchState.Working
                    RaiseEvent StateChanged(FetchState.Working)
                    ' Once on, the detector type link is put on the same COM port with capture
                    ' enabled, so InstrumentHasConfigEntry can read its replies.
                    _detectorTypeComLink.ComPort = Me._spotMapLink.ComPort
                    _detectorTypeComLink.CtlCapture = True
                    _detectorTypeComLink.Unlock()

                    'Set the processing unit information
                    If Me.InstrumentHasConfigEntry("ctrl_fpga") Then
                        ProcessingUnit = "SPRAC"
                    Else
                        If Me.InstrumentHasConfigEntry("led_last_current") Then
                            Me.ProcessingUnit = "T200"

                            Me.ImseDetector = Me.InstrumentHasConfigEntry("E118ver")
                        Else
                            Me.ProcessingUnit = "SOLRATO3D"
                        End If
                    End If

                    _detectorTypeComLink.CtlCapture = False
                    _detectorTypeComLink.CapturedStdout = ""

                    ' Starts the chain: the reply line containing processing_unit makes the Stdout
                    ' handler queue all the further config queries.
                    Me._spotMapLink.QueueSpawn = "config processing_unit"
                Case AxBCOMLNKLib.lnkConnection.lnkFailed
                    _fetchState = FetchState.InitiatingFailed
                    RaiseEvent StateChanged(FetchState.InitiatingFailed)
            End Select
        Catch systemException As Exception
            ' An exception while probing is shown and not rethrown, so the state stays at the
            ' value set before the failure, Working in the lnkOn case.
            MessageBox.Show(systemException.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Configure instument for instrument specific settings that we want to keep in the exported data
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _spotMapLink_Stdout(ByVal sender As Object, ByVal e As _DBComLnkEvents_StdoutEvent) Handles _spotMapLink.Stdout

        Dim rowIntervall() As String
        Dim normLimit() As String
        Dim subRowIntervall() As String

        Try
            ' A reply reporting missing parameters becomes an exception, caught below and shown in
            ' a message box.
            If e.szLine.IndexOf("%Some parameter(s) not found") <> -1 Then
                Throw New Exception("Missing a Config intry on the instrument!")
            End If

            ' Lines with no '=' or ';' and no end marker are taken as spotmap rows. Every other
            ' line goes through the keyword branches in order, and the first keyword found wins.
            If e.szLine.IndexOf("="c) = -1 AndAlso e.szLine.IndexOf(";"c) = -1 AndAlso _
                e.szLine.IndexOf("END_OF_DATA") = -1 AndAlso e.szLine.ToUpper.IndexOf("%END") = -1 Then
                'Dette börjar bli iffy- men här vet vi att stdut mest troligt innehåller spotmap-data
                UpdateSpracSpotMapRow(e.szLine)
            ElseIf e.szLine.IndexOf("processing_unit") <> -1 Then
                ' T200 units also get "led_set c". Every unit except SPRAC is asked for calib
                ' rows, because SPRAC tables are filled from spotmap lines instead.
                If String.Compare(Me.ProcessingUnit, "T200", True) = 0 Then
                    Me._spotMapLink.QueueSpawn = "led_set c"

                End If
                If String.Compare(Me.ProcessingUnit, "SPRAC", True) <> 0 Then
                    Me._spotMapLink.QueueSpawn = "config calib_rows"

                End If
                ' Query for configured values in the instrument
                Me._spotMapLink.QueueSpawn = "config ad_row_width"
                Me._spotMapLink.QueueSpawn = "config ad_count"
                Me._spotMapLink.QueueSpawn = "config ad_cut_limit"
                Me._spotMapLink.QueueSpawn = "config norm_limits"
                Me._spotMapLink.QueueSpawn = "config detector_row_range"
                Me._spotMapLink.QueueSpawn = "config ad_cycle"
                Me._spotMapLink.QueueSpawn = "config ad_scans"
                Me._spotMapLink.QueueSpawn = "config led_last_current"
                Me._spotMapLink.QueueSpawn = "config default_led_last_current"
                Me._spotMapLink.QueueSpawn = "config set_fpga"

            ElseIf e.szLine.IndexOf("calib_rows") <> -1 Then
                ' Everything after the first '=' is split on commas, and each entry keeps any
                ' surrounding spaces.
                Me._calibRows = e.szLine.Substring(e.szLine.IndexOf("="c) + 1).Split(","c)
            ElseIf e.szLine.IndexOf("ad_count") <> -1 Then
                Me._adConverters = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
                If Me.ImseDetector Then
                    ' For IMSE detectors the count is capped by the imseAdConverter setting: 8
                    ' converters on the instrument with a setting of 4 gives 4. The setting text
                    ' must be numeric, or CInt throws.
                    Me.AdConverters = Math.Min(CInt(Solrato.ConfigurationManagement.ConfigurationManager.Instance.GetSetting("imseAdConverter")), Me._adConverters)
                End If
            ElseIf e.szLine.IndexOf("ad_cut_limit") <> -1 Then
                Me.AdCutLimit = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("ad_cycle") <> -1 Then
                Me.AdCycle = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("ad_scans") <> -1 Then
                Me.AdScans = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("ad_row_width") <> -1 Then
                Me.AdRowWidth = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("default_led_last_current") <> -1 Then
                ' Tested before led_last_current because that name is contained in
                ' default_led_last_current. In the other order, default values would land in
                ' LedLastCurrent.
                Me.DefaultLedLastCurrent = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("led_last_current") <> -1 Then
                Me.LedLastCurrent = CInt(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
            ElseIf e.szLine.IndexOf("set_fpga") <> -1 Then
                ' Skips '=' and the next two characters and parses the rest as hexadecimal:
                ' "set_fpga=0x1F" gives "1F", which is 31.
                Me.SetFPGA = Convert.ToInt32(e.szLine.Substring(e.szLine.IndexOf("="c) + 3), 16)

            ElseIf e.szLine.IndexOf("detector_row_range") <> -1 Then

                rowIntervall = e.szLine.Substring(e.szLine.IndexOf("="c) + 1).Split(","c)
                ' Needs at least two comma-separated values. Otherwise the DipCheckException below
                ' is caught by this handler's Catch and shown.
                If rowIntervall.GetUpperBound(0) > 0 Then
                    Me.DetectorRowMin = CInt(rowIntervall(0))
                    Me.DetectorRowMax = CInt(rowIntervall(1))

                    If String.Compare(Me.ProcessingUnit.ToUpper, "SPRAC", True) = 0 Then
                        ' SPRAC rows stay in detector numbering and are filled later from spotmap
                        ' lines. Other units get logical rows at the instrument's row width, which
                        ' also resets any binning chosen before.
                        AddSpracSpotMapRows(Me.DetectorRowMin, Me.DetectorRowMax)
                    Else
                        Me.ChangeBinning(Me.AdRowWidth)
                    End If


                    If String.Compare(Me.ProcessingUnit, "SPRAC", True) = 0 Then
                        ' Only SPRAC asks for sub-row grouping and the spotmap records. Those
                        ' record lines reach UpdateSpracSpotMapRow through the first branch above.
                        Me._spotMapLink.QueueSpawn = "config avail_ad_sub_rows"
                        Me._spotMapLink.QueueSpawn = "addrec spotmap"

                        ' Query for new data from the instrument
                        If Me._initMode = InitMode.DetectorMode Then
                            Me._spotMapLink.QueueSpawn = "rawdata -u " + Me.DetectorRowMin.ToString()
                        End If
                    Else
                        ' Query for new data from the instrument
                        If Me._initMode = InitMode.DetectorMode Then
                            Me._spotMapLink.QueueSpawn = "rawdata -u " + Me.DetectorRowMin.ToString()
                        End If
                    End If

                Else
                    'Failed to get detector_row_range
                    Throw New DipCheckException(DipCheckExceptionType.FailedToGetDetectorRowRange)
                End If

                ' Get detecor pixel limits
            ElseIf e.szLine.IndexOf("norm_limits") <> -1 Then

                normLimit = e.szLine.Substring(e.szLine.IndexOf("="c) + 1).Split(","c)
                ' Fewer than two values leaves the pixel limits unchanged, with no error, unlike
                ' detector_row_range.
                If normLimit.GetUpperBound(0) > 0 Then
                    Me.DetectorPixelMin = CInt(normLimit(0))
                    Me.DetectorPixelMax = CInt(normLimit(1))
                End If
            ElseIf e.szLine.IndexOf("avail_ad_sub_rows") <> -1 Then
                subRowIntervall = e.szLine.Substring(e.szLine.IndexOf("="c) + 1).Split(","c)
                If subRowIntervall.GetUpperBound(0) > 0 Then
                    Me.GroupedRowsSingel = CInt(subRowIntervall(0))
                    Me.GroupedRowsGrouped = CInt(subRowIntervall(1))
                    ' The grouped value becomes the selected row mode after each reply.
                    Me.SelectedRowMode = Me.GroupedRowsGrouped
                End If

            ElseIf e.szLine.IndexOf(";") <> -1 Then
                If e.szLine.IndexOf("=") <> -1 Then
                    ' A line with '=' starts a new count from the text after it, and a line
                    ' without '=' adds to the count. For "x=1;2;3" followed by "4;5", Pixels is 3
                    ' and then 5. A trailing ';' adds an empty last field, which is counted too.
                    Me.Pixels = e.szLine.Split("="c)(1).Split(";"c).GetLength(0)
                Else
                    Me.Pixels += e.szLine.Split(";"c).GetLength(0)
                End If
            End If
        Catch ex As Exception
            ' A failing line is reported and dropped, and the handler returns normally, so later
            ' lines are still processed.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Report the exit code
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _spotMapLink_Exitcode(ByVal sender As Object, ByVal e As _DBComLnkEvents_ExitcodeEvent) Handles _spotMapLink.Exitcode
        Try
            ' Exit code 0 sets Finished. Any other code sets InstrumentError and shows a dialog
            ' over the owner form with the converted code.
            If e.exitcode = 0 Then
                _fetchState = FetchState.Finished
                RaiseEvent StateChanged(FetchState.Finished)
            Else
                _fetchState = FetchState.InstrumentError
                RaiseEvent StateChanged(FetchState.InstrumentError)
                Solrato.MessageManagement.MessageManager.Instance.ShowDialog(_ownerForm, "DipCheckMessages", "InstrumentError", New String() {ConvertOS9Exitcode(e.exitcode)})
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
