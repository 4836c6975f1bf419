' Turns a list of position items into MDL sub-methods, regions and position variables for a run.
' The constructor stores one default region layout per solution type and sorts the incoming items
' by cycle instance number. GeneratePositions then walks the sorted items in order. For each item
' it asks CreateRegion for a region name, which creates each named region only once, and finds or
' creates the matching "CycleN" sub-method. It then adds a position variable with volume,
' carry-over, vial name and user-defined column properties, and sets the overall region order
' last. _regionList and the _sampleRegions colour counter are state shared by both methods.
' PositionInformation is a read-only holder of four layout defaults.
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports System.Drawing
Imports System.Windows.Forms
Imports Solrato.Windows.Forms.RackTray
Imports Solrato.S200.MethodRun
Imports Solrato.S200.MethodRun.CommandSample

''' <summary>
''' This class generates in the MDL the positions required to perform the run. For the moment this is being used
''' by the ExperimentTool (via ExperimentToolWizard) to implement an S200 version of the workflow for the
''' Campaign Information wizards. It will be used later on when re-factoring the Campaign Information wizards
''' to use the new WorkflowEngine. When implemanting this code I tried to mimic what was done in the OLD MethodRunWizard.
''' </summary>
''' <remarks></remarks>
Public Class PositionGenerator

    ''' <summary>
    ''' Items keyed by their cycle instance number as a string, kept in ascending cycle order by
    ''' CreateSortedPositionList; one entry is added per input item.
    ''' </summary>
    Private _positionList As KeyValueList
    Private _wizardService As WizardService
    Private _experimentMethod As MDLMethod
    ''' <summary>
    ''' Maps a region name to the MDLMethodPositionRegion created for it. CreateRegion uses it to
    ''' create each region once, and GeneratePositions uses it to set that region's sort order.
    ''' </summary>
    Private _regionList As KeyValueList
    ''' <summary>
    ''' Counts the regions coloured by KnownColor offset. It grows only when such a region is
    ''' actually created and is reset to zero at the start of GeneratePositions.
    ''' </summary>
    Private _sampleRegions As Integer
    ''' <summary>
    ''' Each PositionInformation field supplies the rack type, vial size, fill order and anchor used
    ''' by CreateRegion for its solution type. Normalize, Predip and Reagent regions use fixed
    ''' values instead.
    ''' </summary>
    Private _capture As PositionInformation
    Private _carryOver As PositionInformation
    Private _enhancement As PositionInformation
    Private _regeneration As PositionInformation
    Private _sample As PositionInformation
    Private _predipSample As PositionInformation
    Private _otherSolution As PositionInformation
    Private _predipOtherSolution As PositionInformation
    Private _mixWithSolution As PositionInformation
    Private _mix As PositionInformation
    Private _solventCorrection As PositionInformation
    Private _wash As PositionInformation

    ''' <summary>
    ''' Stores the per-type defaults and sorts the items right away, so _positionList is ready
    ''' before GeneratePositions is called. _regionList starts empty, so no region exists until
    ''' GeneratePositions runs.
    ''' </summary>
    Public Sub New(ByVal positionList As Positions, _
                   ByVal wizService As WizardService, _
                   ByVal experimentMethod As MDLMethod, _
                   ByVal capturePosition As PositionInformation, _
                   ByVal enhancementPosition As PositionInformation, _
                   ByVal regenerationPosition As PositionInformation, _
                   ByVal samplePosition As PositionInformation, _
                   ByVal predipSamplePosition As PositionInformation, _
                   ByVal otherSolutionPositon As PositionInformation, _
                   ByVal predipOtherSolutionPosition As PositionInformation, _
                   ByVal mixWithSolutionPosition As PositionInformation, _
                   ByVal mixPosition As PositionInformation, _
                   ByVal solventCorrectionPosition As PositionInformation, _
                   ByVal washPosition As PositionInformation, _
                   ByVal carryOverPosition As PositionInformation _
                   )

        _wizardService = wizService
        CreateSortedPositionList(positionList)
        _experimentMethod = experimentMethod
        _regionList = New KeyValueList
        _capture = capturePosition
        _enhancement = enhancementPosition
        _regeneration = regenerationPosition
        _sample = samplePosition
        _predipSample = predipSamplePosition
        _otherSolution = otherSolutionPositon
        _predipOtherSolution = predipOtherSolutionPosition
        _mixWithSolution = mixWithSolutionPosition
        _mix = mixPosition
        _solventCorrection = solventCorrectionPosition
        _wash = washPosition
        _carryOver = carryOverPosition

    End Sub

    ''' <summary>
    ''' Takes the unsorted positionList given by the MRExperimentToolWizard and sorts it by ordering 
    ''' the solutions to use by cyle instance.
    ''' This function builds the _positionList member.
    ''' </summary>
    ''' <param name="positionList"></param>
    ''' <remarks></remarks>
    Private Sub CreateSortedPositionList(ByVal positionList As Positions)
        ' Builds a new list by insertion sort, placing each input item in turn.
        Dim sortedPositionList As New KeyValueList(True)
        Dim posItem As PositionItem
        Dim found As Boolean
        Dim keyValueListCount As Integer

        For ix As Integer = 0 To positionList.Count - 1
            posItem = positionList.GetPositionItem(ix)

            ' just add if we have no items
            keyValueListCount = sortedPositionList.Count
            If (keyValueListCount > 0) Then
                ' Calculate the position of the new item in the keyValueList
                ' We are sorting by cycle number - sorted in ascending order
                found = False
                ' Finds the first stored key greater than the item's cycle. Inserting before it
                ' keeps items with equal cycle numbers in arrival order. For example, arrivals
                ' with cycles 2, 0, 2, 1 give [2], then [0,2], then [0,2,2], then [0,1,2,2]. The
                ' second 2 is appended because no key exceeds 2, and the 1 goes in at index 1,
                ' before the first 2.
                For Idx As Integer = 0 To keyValueListCount - 1
                    ' Keys are stored as strings, so they are converted back to integers for the
                    ' comparison. A string comparison would place "10" before "2".
                    If Convert.ToInt32(sortedPositionList.Item(Idx).Key) > posItem.cycleInstanceNumber Then
                        found = True
                        sortedPositionList.Insert(Idx, posItem.cycleInstanceNumber.ToString, posItem)
                        Exit For
                    End If
                Next

                ' No larger key was found, so the item belongs at the end; this also covers a
                ' cycle equal to the last stored one.
                If Not found Then
                    sortedPositionList.Add(posItem.cycleInstanceNumber.ToString, posItem)
                End If
            Else
                ' The first item goes straight in because there is nothing to compare against.
                sortedPositionList.Add(posItem.cycleInstanceNumber.ToString, posItem)
            End If
        Next

        _positionList = sortedPositionList
    End Sub

    ''' <summary>
    ''' Return the type of the region and also create the region
    ''' </summary>
    ''' <param name="posItem"></param>
    ''' <remarks></remarks>
    Private Function CreateRegion(ByVal posItem As PositionItem) As String
        ' A solution type that matches no Case leaves this Nothing, creates no region and returns
        ' Nothing to the caller.
        Dim regionType As String = Nothing
        Dim region As MDLMethodPositionRegion
        Select Case posItem.solutionType
            Case SolutionType.Capture
                regionType = "Capture"
                ' Every Case guards creation with this check, so any number of items sharing a
                ' region name produce one region; later items only receive the name.
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _capture.DefaultRegionRackType, _capture.DefaultUseVialSize, _capture.DefaultFillOrder, Color.LightBlue, _capture.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If


            Case SolutionType.CarryOver
                regionType = "Carry-over"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _carryOver.DefaultRegionRackType, _carryOver.DefaultUseVialSize, _carryOver.DefaultFillOrder, Color.Chocolate, _carryOver.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.Enhancement

                regionType = "Enhancement"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _enhancement.DefaultRegionRackType, _enhancement.DefaultUseVialSize, _enhancement.DefaultFillOrder, Color.DarkOrange, _enhancement.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If

            Case SolutionType.Normalize
                regionType = "Normalize"
                If Not _regionList.Contains(regionType) Then
                    ' Normalize, Predip and Reagent regions ignore the constructor defaults and
                    ' always use the reagent rack, column fill and bottom-left anchor.
                    region = _experimentMethod.CreateRegion(regionType, RegionRackType.Reagent, UseVialSize.Big, FillOrder.Column, Color.Azure, AnchorPosition.BottomLeft)
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.Predip
                regionType = "Predip"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, RegionRackType.Reagent, UseVialSize.Big, FillOrder.Column, Color.BlueViolet, AnchorPosition.BottomLeft)
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.Reagent
                regionType = "Reagents"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, RegionRackType.Reagent, UseVialSize.AnySize, FillOrder.Column, Color.DarkGreen, AnchorPosition.BottomLeft)
                    _regionList.Add(regionType, region)
                End If

            Case SolutionType.Regeneration
                regionType = "Regeneration"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _regeneration.DefaultRegionRackType, _regeneration.DefaultUseVialSize, _regeneration.DefaultFillOrder, Color.Brown, _regeneration.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.Sample
                ' The name comes from the item's block type. A "Solvent correction" block gets "
                ' Sample" appended, giving "Solvent correction Sample", which matches an entry in
                ' the region order set at the end of GeneratePositions. A "Calibration" block
                ' gives the region "Calibration".
                If MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType.Equals("Solvent correction") Then
                    regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType & " Sample"
                Else
                    regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType
                End If

                If Not _regionList.Contains(regionType) Then
                    ' The colour is KnownColor value 47 plus the counter, and the counter advances
                    ' only here and in the other block-named cases. As a result, the first such
                    ' region created uses 47 and the next uses 48.
                    region = _experimentMethod.CreateRegion(regionType, _sample.DefaultRegionRackType, _sample.DefaultUseVialSize, _sample.DefaultFillOrder, Color.FromKnownColor(CType(47 + _sampleRegions, KnownColor)), _sample.DefaultAnchorPosition)
                    _sampleRegions = _sampleRegions + 1
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.FlankingSolution
                regionType = "Flanking solution"
                If Not _regionList.Contains(regionType) Then
                    ' The flanking solution region always sits on the reagent rack but takes vial
                    ' size, fill order and anchor from the sample defaults.
                    region = _experimentMethod.CreateRegion(regionType, RegionRackType.Reagent, _sample.DefaultUseVialSize, _sample.DefaultFillOrder, Color.FromKnownColor(CType(47 + _sampleRegions, KnownColor)), _sample.DefaultAnchorPosition)
                    _sampleRegions = _sampleRegions + 1
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.PreDipSample
                ' Named the same way as Sample, so a predip sample and a sample from the same
                ' block type share one region. Whichever item is processed first decides its
                ' layout and colour.
                If MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType.Equals("Solvent correction") Then
                    regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType & " Sample"
                Else
                    regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType
                End If
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _predipSample.DefaultRegionRackType, _predipSample.DefaultUseVialSize, _predipSample.DefaultFillOrder, Color.FromKnownColor(CType(47 + _sampleRegions, KnownColor)), _predipSample.DefaultAnchorPosition)
                    _sampleRegions = _sampleRegions + 1
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.OtherSolution

                ' OtherSolution and PreDipOtherSolution both produce "<block type> General", so
                ' they share a region per block type in the same first-creator-wins way.
                regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType + " General"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _otherSolution.DefaultRegionRackType, _otherSolution.DefaultUseVialSize, _otherSolution.DefaultFillOrder, Color.FromKnownColor(CType(47 + _sampleRegions, KnownColor)), _otherSolution.DefaultAnchorPosition)
                    _sampleRegions = _sampleRegions + 1
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.PreDipOtherSolution

                regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType + " General"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _predipOtherSolution.DefaultRegionRackType, _predipOtherSolution.DefaultUseVialSize, _predipOtherSolution.DefaultFillOrder, Color.FromKnownColor(CType(47 + _sampleRegions, KnownColor)), _predipOtherSolution.DefaultAnchorPosition)
                    _sampleRegions = _sampleRegions + 1
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.MixWithSolution
                regionType = "Mix with"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _mixWithSolution.DefaultRegionRackType, _mixWithSolution.DefaultUseVialSize, _mixWithSolution.DefaultFillOrder, Color.Chartreuse, _mixWithSolution.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If

            Case SolutionType.Mix
                ' Mix regions are per block type, for example "Calibration Mix" for a Calibration
                ' block.
                regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType
                regionType = regionType & " Mix"
                Dim useVialSize As UseVialSize = _mix.DefaultUseVialSize

                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _mix.DefaultRegionRackType, useVialSize, _mix.DefaultFillOrder, Color.LightGreen, _mix.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If


            Case SolutionType.SolventCorrection
                Dim blockAdapter = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId)

                ' The buffer change value is part of the name, so each buffer value gets its own
                ' region. For example, a Solvent correction block with value 2 gives "Solvent
                ' correction (buffer 2)".
                regionType = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId).BlockType & " (buffer " & blockAdapter.BufferChangeVAlue & ")"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _solventCorrection.DefaultRegionRackType, _solventCorrection.DefaultUseVialSize, _solventCorrection.DefaultFillOrder, Color.Blue, _solventCorrection.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If
            Case SolutionType.Wash
                regionType = "Wash"
                If Not _regionList.Contains(regionType) Then
                    region = _experimentMethod.CreateRegion(regionType, _wash.DefaultRegionRackType, _wash.DefaultUseVialSize, _wash.DefaultFillOrder, Color.Yellow, _wash.DefaultAnchorPosition)
                    _regionList.Add(regionType, region)
                End If

        End Select
        ' Returns the name even when the region already existed, because the caller needs it for
        ' every item.
        Return regionType
    End Function


    ''' <summary>
    ''' Generates the positions to be introduced in the positionField of the commands of the MDL
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GeneratePositions() As Boolean
        ' The only return value is True; exceptions from the MDL or adapter calls outside the two
        ' Try blocks propagate to the caller.
        Dim posItem As PositionItem
        Dim posField As String
        Dim subMethodName As String
        Dim region As String = Nothing
        Dim subMethod As MDLSubMethod
        Dim userDefinedColValue As String
        Dim partnerRBPosition As String = ""

        Dim allowSampleToCarryOver As Boolean

        Dim isCycle0 As Boolean
        Dim use96SamplePosition As Boolean
        Dim addRBPosition As Boolean
        Dim concSortKeyFound As Boolean
        Dim newPositionVariable As MDLMethodPositionVariable
        Dim rack As RackPosition
        Dim sampleData As Dictionary(Of String, String)
        Dim formatedVialName As String = ""
        Dim tmpPositionArray() As String
        Dim positionArrayVial As String()
        Dim returnValueDouble As Double
        Dim useForSorting As String
        Dim setSorting As Boolean

        Dim useForSortingPositioning As String = Nothing
        Dim userDefined As String
        ' Used to read parameters pis text
        Dim lastParameterValue As String

        Dim positionBaseName As String

        Dim cmd As BaseCommand
        Dim keyString As String
        Dim blockAdapter As BlockAdapter

        ' Both racks are unlocked, keeping their current names, before any position is generated.
        rack = RackPosition.R1
        If _wizardService.RunSettings.IsRackLocked(RackPosition.R1) Then
            _wizardService.RunSettings.LockRack(RackPosition.R1, False, _wizardService.RunSettings.RackName(RackPosition.R1))
        End If
        rack = RackPosition.R2
        If _wizardService.RunSettings.IsRackLocked(RackPosition.R2) Then
            _wizardService.RunSettings.LockRack(RackPosition.R2, False, _wizardService.RunSettings.RackName(RackPosition.R2))
        End If

        ' Resetting here makes colours start again at offset 47 on each call. _regionList is not
        ' cleared, though, so a region created in an earlier call is reused and not recreated.
        _sampleRegions = 0 'initialize the number of sample samples 
        ' Items are visited in ascending cycle order because of the earlier sort.
        For posNo As Integer = 0 To _positionList.Count - 1

            Dim keyValuePair As DictionaryEntry
            keyValuePair = _positionList.Item(posNo)
            posItem = DirectCast(keyValuePair.Value, Solrato.MethodRun.Model.PositionItem)

            ' The region is created, or found, before the sub-method, and its name is passed to
            ' AddPositionVariable below.
            region = CreateRegion(posItem)
            Dim position As String
            Dim tmpPositionString As String

            ' For example, cycle instance 3 gives the sub-method name "Cycle3".
            position = "Cycle" & CType(posItem.cycleInstanceNumber, String)

            ' Any exception from the lookup is taken to mean the sub-method does not exist yet.
            ' The first item of a cycle therefore creates it, and later items of that cycle reuse
            ' it.
            Try
                subMethod = _experimentMethod.GetSubMethod(position)
            Catch ex As Exception
                subMethod = _experimentMethod.CreateSubMethod(position, "")
            End Try

            ' The command is used below for the imported-data key and for deciding which
            ' user-defined columns become properties.
            cmd = MethodManager.Instance.FetchCycleAdapter(posItem.CycleId).GetCommand(posItem.CommandId)


            ' Carry-over is allowed only for predip other solutions, predip samples and solvent
            ' correction positions.
            Select Case posItem.solutionType
                Case SolutionType.PreDipOtherSolution, SolutionType.PreDipSample _
                 , SolutionType.SolventCorrection
                    allowSampleToCarryOver = True
                Case Else
                    allowSampleToCarryOver = False

            End Select
            ' These are reset for every item. useForSortingPositioning is not, so a Conc key found
            ' for one item is also passed to AddPositionVariable for the items that follow.
            setSorting = False 'False to set sorting information otherwise true default false
            useForSorting = "" 'Used for sorting positioning table if there is any user defined column which contains areavalues (value >0)
            formatedVialName = ""
            use96SamplePosition = False
            Dim methodAdapter As BlockAdapter

            ' Without a block adapter there is no imported vial name, and isCycle0 is True.
            If Not MethodManager.Instance.FetchBlockAdapter(posItem.BlockId) Is Nothing Then
                methodAdapter = MethodManager.Instance.FetchBlockAdapter(posItem.BlockId)


                Try
                    Dim blockList As Dictionary(Of String, String)
                    If Not _wizardService.ImportedSampleData Is Nothing Then
                        If _wizardService.ImportedSampleData.SampleData.ContainsKey(methodAdapter.BlockName) Then
                            ' Imported data is grouped by block name. Inside each group it is
                            ' keyed by the command GuiName followed by the original instance
                            ' number, for example "Sample" and 2 give "Sample2".
                            blockList = _wizardService.ImportedSampleData.SampleData(methodAdapter.BlockName)


                            If blockList.ContainsKey(cmd.GuiName & posItem.OriginalInstanceNumber) Then
                                formatedVialName = Solrato.Windows.Forms.RackTray.RackTray.FormatVialName(blockList.Item(cmd.GuiName & posItem.OriginalInstanceNumber), False)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure while reading imported data just leaves the vial name empty, so
                    ' generation continues.
                    formatedVialName = ""
                End Try

                ' For samples and predip samples, only Conditioning and Startup blocks set
                ' isCycle0; every other solution type sets it.
                If posItem.solutionType = SolutionType.Sample OrElse posItem.solutionType = SolutionType.PreDipSample Then
                    Select Case methodAdapter.BlockType
                        Case "Conditioning", "Startup"
                            isCycle0 = True
                        Case Else
                            isCycle0 = False
                    End Select
                Else
                    isCycle0 = True 'isCycle0 = Condition information (True = (Set InDesignMode to true))  
                End If
            Else
                isCycle0 = True
            End If

            Select Case posItem.solutionType

                Case SolutionType.SolventCorrection
                    ' The first line of the solution text is the solution itself, and each later
                    ' line is a parameter written as "#key!value". For example, "#Conc!5" becomes
                    ' property key "Conc" with value "5".
                    positionArrayVial = posItem.solution.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                    newPositionVariable = subMethod.AddPositionVariable(posItem.positionField, region, positionArrayVial(0), posItem.volume + posItem.overfill, isCycle0, allowSampleToCarryOver, False, setSorting, formatedVialName, useForSortingPositioning)
                    For ix = 1 To positionArrayVial.Length - 1
                        'load parameters after position var. was added to MDL pr. line each parameter (key,value)
                        tmpPositionArray = positionArrayVial(ix).Split("!"c)
                        'Removes # infront of parameter key value 
                        tmpPositionArray(0) = tmpPositionArray(0).Remove(0, 1) 'remove # from parameter string
                        ' Parameters are added only after the position variable exists, because
                        ' they are stored in its Properties.
                        newPositionVariable.Properties.Add(tmpPositionArray(0), tmpPositionArray(1))
                    Next
                Case SolutionType.Mix
                    ' Mix positions use the overload that takes both the mixed vial volume plus
                    ' its overfill and the item volume plus overfill.
                    newPositionVariable = subMethod.AddPositionVariable(posItem.positionField, region, posItem.solution, posItem.MixedVialVolume + posItem.MixVialOverfill, posItem.volume + posItem.overfill, True, False, formatedVialName, useForSortingPositioning)
                Case Else
                    If Not use96SamplePosition Then
                        ' The volume passed is volume plus overfill; for example, 100 and 20 give
                        ' 120.
                        newPositionVariable = subMethod.AddPositionVariable(posItem.positionField, region, posItem.solution, posItem.volume + posItem.overfill, isCycle0, allowSampleToCarryOver, False, setSorting, formatedVialName, useForSortingPositioning)
                    Else
                        newPositionVariable = subMethod.AddPositionVariable(posItem.positionField, region, posItem.solution, posItem.MixedVialVolume + posItem.MixVialOverfill, posItem.volume + posItem.overfill, False, False, formatedVialName, useForSortingPositioning)
                    End If

            End Select
            'Add column for GID, Sort by, Max repl dev/CV etc
            keyString = ""
            ' Each user-defined column becomes a property only if the command accepts it, and the
            ' command also supplies the property key.
            If Not posItem.UserDefinedColums Is Nothing Then
                concSortKeyFound = False
                For ix = 0 To posItem.UserDefinedColums.Count - 1

                    If Not posItem.UserDefinedColums.Item(ix).Value Is Nothing Then
                        userDefinedColValue = posItem.UserDefinedColums.Item(ix).Value.ToString
                    Else
                        userDefinedColValue = Nothing
                    End If

                    If cmd.AddUserDefinedColumnToPositionVariableProperties(posItem, posItem.UserDefinedColums.Item(ix)) Then
                        keyString = cmd.GetUserdefinedColumnKeyForPositionVariableProperties(posItem, posItem.UserDefinedColums.Item(ix))


                        ' Columns whose key starts with "#" and whose value parses as a number are
                        ' stored as a double together with the original text. Otherwise the raw
                        ' text is stored.
                        If posItem.UserDefinedColums.Item(ix).Key.ToString.StartsWith("#") Then
                            ' Parsing uses the current culture, as CDbl does on the next line, so
                            ' the same decimal separator rules apply to both.
                            If Double.TryParse(userDefinedColValue, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.CurrentInfo, returnValueDouble) Then
                                newPositionVariable.Properties.Add(keyString, CDbl(userDefinedColValue), userDefinedColValue)
                                ' Only the first numeric "#" column whose key contains "Conc"
                                ' becomes the sort key for this item; later ones are still stored
                                ' but are not used for sorting.
                                If posItem.UserDefinedColums.Item(ix).Key.ToString.IndexOf("Conc") <> -1 AndAlso Not concSortKeyFound Then
                                    concSortKeyFound = True
                                    useForSortingPositioning = keyString
                                End If
                            Else
                                newPositionVariable.Properties.Add(keyString, userDefinedColValue)
                            End If
                        Else
                            newPositionVariable.Properties.Add(keyString, userDefinedColValue)
                        End If

                    End If
                Next
                If concSortKeyFound Then
                    ' The item's region is looked up by name, and its PositioningSortOrder(1) is
                    ' set to sort ascending on the Conc property key.
                    Dim regionSortData As New MDLMethodPositionRegion.PositioningSortData(useForSortingPositioning, SortOrder.Ascending)
                    DirectCast(_regionList.ItemValue(region), MDLMethodPositionRegion).PositioningSortOrder(1) = regionSortData
                End If

            End If

        Next


        ' Set once after all items have been processed; the names here follow the region names
        ' built in CreateRegion.
        _experimentMethod.Regions.SetRegionOrder("Calibration;Calibration General;Calibration Mix;Control sample;Control sample General;Control sample Mix;Sample; Sample General;Sample Mix;Undefined;Undefined General;Undefined Mix;Solvent correction;Solvent correction Sample;Solvent correction General;Solvent correction Mix;Startup;Startup General;Startup Mix;Capture;Enhancement;Regeneration;Predip;Mix with;Carry-over;Wash;Conditioning;Conditioning General")
        Return True

    End Function

End Class


''' <summary>
''' Read-only holder of the default rack type, vial size, fill order and anchor that CreateRegion
''' uses for one solution type; the values are fixed at construction.
''' </summary>
Public Class PositionInformation
    Private _regionRackType As RegionRackType
    Private _useVialSize As UseVialSize
    Private _fillOrder As FillOrder
    Private _anchorPosition As AnchorPosition

    Public Sub New(ByVal defaultRegionRackType As RegionRackType, _
                   ByVal defaultUseVialSize As UseVialSize, _
                   ByVal defaultFillOrder As FillOrder, _
                   ByVal defaultAnchorPosition As AnchorPosition)

        _regionRackType = defaultRegionRackType
        _useVialSize = defaultUseVialSize
        _fillOrder = defaultFillOrder
        _anchorPosition = defaultAnchorPosition

    End Sub

    Public ReadOnly Property DefaultRegionRackType() As RegionRackType
        Get
            Return _regionRackType
        End Get
    End Property

    Public ReadOnly Property DefaultUseVialSize() As UseVialSize
        Get
            Return _useVialSize
        End Get
    End Property

    Public ReadOnly Property DefaultFillOrder() As FillOrder
        Get
            Return _fillOrder
        End Get
    End Property

    Public ReadOnly Property DefaultAnchorPosition() As AnchorPosition
        Get
            Return _anchorPosition
        End Get
    End Property
End Class
