' Builds an instrument method script from named sub-methods and tracks how the method's position
' variables are tied to racks and vials. Position variables live at method level in _positions and
' inside each sub-method; MapPositionsToRegions groups both sets into named regions. Then either
' LoadAndMapSavedPositions restores a previous vial assignment from XML bags, or AutoVialMapping
' hands the regions to an IVialMapper. Both fill _methodPositions through a shared allocator.
' GenerateMethod refuses to run while positions exist but no mapping has completed, then joins the
' sub-methods' procedure and main lines into one text. BagIOPositions and BagIOPositionOrder write
' and read the "_Positions" and "_PositionOrder" bags so a later run can reuse the same vials and
' ordering.
Imports System.Text
Imports System.Drawing
Imports Syncfusion.Data

Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.ConfigurationManagement.Configuration
Imports Solrato.Windows.Forms.RackTray
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.S200.SharedModules

Namespace Mdl
    Public Class MDLMethod

        ''' <summary>
        ''' When False, which is the field's default, CreateRegion throws on a duplicate region name
        ''' instead of returning the existing region.
        ''' </summary>
        Dim _okThatRegionsAlreadyExist As Boolean

        ''' <summary>
        ''' Sub-methods are keyed by name. GenerateMethod walks its Values twice, once for procedure
        ''' lines and once for main lines, so both blocks come out in the same sub-method order.
        ''' </summary>
        Dim _mdlSubMethods As New OrderedCollection
        Dim _regions As New MDLMethodPositionRegionList
        ''' <summary>
        ''' Snapshot of _regions taken by BackupUserDefinedRegions after a client update and handed
        ''' out by ClientDefaultRegions.
        ''' </summary>
        Dim _defaultRegions As New MDLMethodPositionRegionList
        Dim _variables As New MDLMethodVariableList
        ''' <summary>
        ''' Method-level position variables declared through AddPosition and AddPositionVariable;
        ''' sub-method positions are held by the sub-methods themselves.
        ''' </summary>
        Dim _positions As New MDLMethodPositionVariableList
        ''' <summary>
        ''' Concrete vial assignments produced by restore or auto mapping. Both mapping paths
        ''' replace this list together with _positionAllocator, unless a restored mapping is being
        ''' extended.
        ''' </summary>
        Dim _methodPositions As New MDLMethodPositionList
        Dim _positionAllocator As New MDLMethodPositionAllocator
        Dim _vialMapper As IVialMapper
        ''' <summary>
        ''' Gate for GenerateMethod. It is reset to False at the start of both mapping paths and set
        ''' True only when LoadAndMapSavedPositions reaches its end or the mapper returns without
        ''' throwing.
        ''' </summary>
        Dim _autoVialMappingDone As Boolean

        Dim _subMethodsSubstituted As Boolean

        Dim _cmdConfiguration As CommandConfiguration
        Dim _needles As NeedlesConfiguration

        Dim _methodLines As String
        Dim _sampleData As XmlConfiguration

        Dim _runSettings As RunSettings
        Private Shared _log As log4net.ILog = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        Dim _defaultColorIndex As Integer = 0
        ''' <summary>
        ''' Palette used by CreateDefaultRegion for names that match no built-in region. It has ten
        ''' entries, so the eleventh user-defined region reuses the first color.
        ''' </summary>
        Private Shared _defaultColors_st As KnownColor() = {KnownColor.Aquamarine, KnownColor.Bisque, KnownColor.Blue, KnownColor.Brown, _
            KnownColor.CadetBlue, KnownColor.BurlyWood, KnownColor.Green, KnownColor.DeepPink, _
            KnownColor.DarkOliveGreen, KnownColor.Firebrick}

        ''' <summary>
        ''' Outcome of reading saved positions. NoBagIOPositions means there was nothing to read.
        ''' The two NotPossible values tell the caller the saved mapping cannot be reused; the
        ''' second one is used when a rack cannot hold mix vials. PositionsAddedAfterSave means the
        ''' position count changed but locked positions let the read continue.
        ''' </summary>
        Enum ReadBagIOPositionsResult
            NoBagIOPositions
            NotPossibleToUseSavedPositions
            NotPossibleToUseSavedPositionsRackDoesNotMeetRequirements
            PositionsReadCorrectly
            PositionsAddedAfterSave
        End Enum

        Public ReadOnly Property AutoVialMappingDone() As Boolean
            Get
                Return _autoVialMappingDone
            End Get
        End Property

        Public ReadOnly Property SubMethods() As ICollection
            Get
                Return _mdlSubMethods.Values
            End Get
        End Property

        Public ReadOnly Property MethodLines() As String
            Get
                Return _methodLines
            End Get
        End Property

        Public Property Regions() As MDLMethodPositionRegionList
            Get
                Return _regions
            End Get
            Set(ByVal value As MDLMethodPositionRegionList)
                _regions = value
            End Set
        End Property

        ''' <summary>
        ''' Replaced by ClearVariables, so a reference kept from before that call no longer reflects
        ''' the method.
        ''' </summary>
        Public ReadOnly Property Positions() As MDLMethodPositionVariableList
            Get
                Return _positions
            End Get
        End Property

        ''' <summary>
        ''' Replaced wholesale by both mapping paths, so a reference taken before a new mapping is
        ''' stale afterwards.
        ''' </summary>
        Public ReadOnly Property MethodPositions() As MDLMethodPositionList
            Get
                Return _methodPositions
            End Get
        End Property

        ''' <summary>
        ''' Reading this property has a side effect: it first refreshes the snapshot if the client
        ''' changed _regions since the last read.
        ''' </summary>
        Friend ReadOnly Property ClientDefaultRegions() As MDLMethodPositionRegionList
            Get
                BackupUserDefinedRegions()
                Return _defaultRegions
            End Get
        End Property


        ''' <summary>
        ''' AutoVialMapping overwrites this with the mapper it is given, so after a mapping it
        ''' returns the last mapper used.
        ''' </summary>
        Friend Property VialMapper() As IVialMapper
            Get
                Return _vialMapper
            End Get
            Set(ByVal value As IVialMapper)
                _vialMapper = value
            End Set
        End Property


        ''' <summary>
        ''' Starts with a DefaultVialMapper. The command and needle configuration are passed on to
        ''' every sub-method and section created here, and runSettings is the default used by the
        ''' GenerateMethod overloads that take none.
        ''' </summary>
        Public Sub New(ByVal cmdConfiguration As CommandConfiguration, ByVal runSettings As RunSettings, ByVal needles As NeedlesConfiguration)
            _vialMapper = New DefaultVialMapper

            _cmdConfiguration = cmdConfiguration

            _runSettings = runSettings
            _needles = needles

            _subMethodsSubstituted = False
        End Sub

        ''' <summary>
        ''' The name doubles as the collection key used by GetSubMethod, ContainsSubMethod and
        ''' RemoveSubMethod.
        ''' </summary>
        Public Function CreateSubMethod(ByVal name As String, ByVal mainLines As String) As MDLSubMethod
            Dim subMethod As New MDLSubMethod(Me, _cmdConfiguration, _needles, name, mainLines)
            _mdlSubMethods.Add(name, subMethod)
            Return subMethod
        End Function
        ''' <summary>
        ''' Same as the two-argument overload, but it also builds the named procedure from
        ''' procedureLines and runs that procedure's variable substitution with False before
        ''' returning.
        ''' </summary>
        Public Function CreateSubMethod(ByVal name As String, ByVal mainLines As String, ByVal procedureLines As String) As MDLSubMethod
            Dim subMethod As New MDLSubMethod(Me, _cmdConfiguration, _needles, name, mainLines)
            _mdlSubMethods.Add(name, subMethod)
            subMethod.CreateProcedure(name, procedureLines).SubstituteVariables(False)
            Return subMethod
        End Function

        Public Function ContainsSubMethod(ByVal name As String) As Boolean
            Return _mdlSubMethods.ContainsKey(name)
        End Function

        ''' <summary>
        ''' The stored item is cast back to MDLSubMethod; callers can check the name with
        ''' ContainsSubMethod first.
        ''' </summary>
        Public Function GetSubMethod(ByVal name As String) As MDLSubMethod
            Return CType(_mdlSubMethods.Item(name), MDLSubMethod)
        End Function

        ''' <summary>
        ''' Removing a name that is not present does nothing rather than raising an error.
        ''' </summary>
        Public Sub RemoveSubMethod(ByVal name As String)
            If _mdlSubMethods.ContainsKey(name) Then
                _mdlSubMethods.Remove(name)
            End If
        End Sub

        Public Function CreateMDLSection(ByVal methodLines As String) As MDLSection
            Return New MDLSection(_cmdConfiguration, _needles, methodLines)
        End Function

        ''' <summary>
        ''' Region names must be unique. A second call with the same name throws IdentifierNotUnique
        ''' unless _okThatRegionsAlreadyExist is True. In that case the existing region is returned,
        ''' and the new rack, vial size, fill order, color and anchor arguments are ignored.
        ''' </summary>
        Public Function CreateRegion(ByVal name As String, ByVal rack As RegionRackType, ByVal useVialSize As UseVialSize, ByVal fillOrder As FillOrder, ByVal color As System.Drawing.Color, ByVal anchor As AnchorPosition) As MDLMethodPositionRegion
            If Not _regions.ContainsRegion(name) Then
                Dim positionRegion As New MDLMethodPositionRegion(name, rack, useVialSize, fillOrder, color, anchor)
                _regions.Add(positionRegion)
                Return positionRegion
            Else
                If Not _okThatRegionsAlreadyExist Then
                    Throw New Exceptions.InvalidArgumentException(Exceptions.InvalidArgumentExceptionType.IdentifierNotUnique, name)
                Else
                    Return _regions.Item(name)
                End If
            End If
        End Function

        ''' <summary>
        ''' Works as an upsert: an existing variable keeps its object and only receives the new
        ''' value, so references obtained earlier through GetVariable see the change.
        ''' </summary>
        Public Sub AddVariable(ByVal name As String, ByVal value As String)
            If _variables.ContainsVariable(name) Then
                _variables.Item(name).Value = value
            Else
                Dim variable As New MDLMethodVariable(name, value)
                _variables.Add(variable)
            End If
        End Sub

        ''' <summary>
        ''' Also drops all method-level position variables. Regions keep their references to the old
        ''' ones until MapPositionsToRegions runs again and clears them.
        ''' </summary>
        Friend Sub ClearVariables()
            _variables = New MDLMethodVariableList
            _positions = New MDLMethodPositionVariableList
        End Sub

        ''' <summary>
        ''' Returns Nothing for an unknown name rather than throwing; GetVariableValue follows the
        ''' same rule.
        ''' </summary>
        Friend Function GetVariable(ByVal name As String) As MDLMethodVariable
            If _variables.ContainsVariable(name) Then
                Return _variables.Item(name)
            End If
            Return Nothing
        End Function

        Friend Function GetVariableValue(ByVal name As String) As String
            If _variables.ContainsVariable(name) Then
                Return _variables.Item(name).Value
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Declaring the same name twice merges into one variable. The first call creates it with
        ''' the given region, save key and default position. Later calls only pass content, volume
        ''' and flags to AddToPosition, and exact is used only on such a merge. A volume of zero is
        ''' accepted; a negative one throws InvalidVolumeDefinition.
        ''' </summary>
        Public Function AddPosition(ByVal name As String, ByVal regionName As String, ByVal content As String, ByVal volume As Integer, Optional ByVal pool As Boolean = False, Optional ByVal full As Boolean = False, Optional ByVal locked As Boolean = False, Optional ByVal exact As Boolean = False, Optional ByVal defaultPosition As String = "", Optional ByVal saveKey As String = Nothing) As MDLMethodPositionVariable
            If volume < 0 Then
                Throw New MDLException(MDLExceptionType.InvalidVolumeDefinition, name, volume.ToString)
            End If

            Dim positionVariable As MDLMethodPositionVariable
            positionVariable = GetPositionVariable(name)

            If positionVariable Is Nothing Then
                positionVariable = New MDLMethodPositionVariable(name, saveKey, Nothing, regionName, content, volume, pool, full, locked, defaultPosition, False)
                _positions.Add(positionVariable)
            Else
                positionVariable.AddToPosition(content, volume, pool, full, locked, exact)
            End If

            Return positionVariable
        End Function


        ''' <summary>
        ''' Declares a mix position, which cannot be merged. It throws if volume exceeds mixVolume
        ''' (for example mixVolume 500 with volume 600), if volume is negative, or if the name is
        ''' already in use. The volume check runs first, so a name clash combined with an over-large
        ''' volume reports the volume error.
        ''' </summary>
        Public Function AddPositionVariable(ByVal name As String, ByVal regionName As String, ByVal content As String, ByVal mixVolume As Integer, ByVal volume As Integer, ByVal mixPosition As Boolean, Optional ByVal locked As Boolean = False, Optional ByVal defaultPosition As String = "", Optional ByVal saveKey As String = Nothing) As MDLMethodPositionVariable
            If volume > mixVolume Then
                Throw New MDLException(MDLExceptionType.UsedMoreVolumeThanAvailableInMixPosition, name)
            End If

            If volume < 0 Then
                Throw New MDLException(MDLExceptionType.InvalidVolumeDefinition, name, volume.ToString)
            End If

            If _positions.ContainsVariable(name) Then
                Throw New MDLException(MDLExceptionType.MixPositionVariableNameAlreadyUsed, name)
            End If

            Dim positionVariable As MDLMethodPositionVariable
            positionVariable = New MDLMethodPositionVariable(name, saveKey, Nothing, regionName, content, mixVolume, volume, mixPosition, locked, defaultPosition, False)
            _positions.Add(positionVariable)
            Return positionVariable
        End Function

        ''' <summary>
        ''' Gives the variable's current Position, or Nothing when no method-level variable has that
        ''' name; sub-method positions are not searched.
        ''' </summary>
        Public Function GetPositionValue(ByVal name As String) As String
            Dim pos As MDLMethodPositionVariable
            pos = GetPositionVariable(name)
            If pos IsNot Nothing Then
                Return pos.Position
            Else
                Return Nothing
            End If
        End Function

        Public Function GetPositionVariable(ByVal name As String) As MDLMethodPositionVariable
            Dim pos As MDLMethodPositionVariable
            If _positions.ContainsVariable(name) Then
                pos = _positions.Item(name)
            Else
                pos = Nothing
            End If

            Return pos
        End Function


        ''' <summary>
        ''' Returns True as soon as any method-level or sub-method position exists. GenerateMethod
        ''' uses it to decide whether a completed vial mapping is required.
        ''' </summary>
        Public Function IsAnyPositionsUsed() As Boolean
            If _positions.Count > 0 Then
                Return True
            End If

            For Each subMethod As MDLSubMethod In _mdlSubMethods
                If subMethod.Positions.Count > 0 Then
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' The public overloads differ only in which RunSettings they pass and whether the mapping
        ''' check is skipped; all of them go through the private GenerateMethod.
        ''' </summary>
        Public Function GenerateMethod() As String
            Return GenerateMethod(_runSettings, False)
        End Function

        Public Function GenerateMethod(ByVal runSettings As RunSettings) As String
            Return GenerateMethod(runSettings, False)
        End Function

        Public Function GenerateMethodIgnorePositions() As String
            Return GenerateMethod(_runSettings, True)
        End Function

        Public Function GenerateMethodIgnorePositions(ByVal runSettings As RunSettings) As String
            Return GenerateMethod(runSettings, True)
        End Function


        ''' <summary>
        ''' Rebuilds region membership from scratch. Regions are emptied first so repeated calls do
        ''' not add a variable twice. Method-level positions are then added before each sub-method's
        ''' positions, which fixes the order later walked by the bag and mapping code. A region name
        ''' that is not yet defined gets a default region from CreateDefaultRegion.
        ''' </summary>
        Friend Sub MapPositionsToRegions()
            Dim logmessage As New StringBuilder

            _regions.ClearPositions()
            For Each position As MDLMethodPositionVariable In _positions
                Dim region As MDLMethodPositionRegion
                If _regions.ContainsRegion(position.RegionName) Then
                    region = _regions.Item(position.RegionName)
                Else
                    region = CreateDefaultRegion(position.RegionName)
                    _regions.Add(region)
                End If

                region.AddPositionVariable(position)
            Next

            For Each subMethod As MDLSubMethod In _mdlSubMethods
                For Each position As MDLMethodPositionVariable In subMethod.Positions
                    Dim region As MDLMethodPositionRegion
                    If _regions.ContainsRegion(position.RegionName) Then
                        region = _regions.Item(position.RegionName)
                    Else
                        region = CreateDefaultRegion(position.RegionName)
                        _regions.Add(region)
                    End If

                    region.AddPositionVariable(position)
                Next
            Next
        End Sub


        ''' <summary>
        ''' Lets a section declare its region ahead of mapping. An empty region name is left alone,
        ''' and an existing region is never replaced.
        ''' </summary>
        Friend Sub CreatePositionRegionIfItIsntDefined(ByVal position As MDLSectionPositionVariable)
            If position.RegionName.Length > 0 Then
                If Not _regions.ContainsRegion(position.RegionName) Then
                    Dim region As MDLMethodPositionRegion
                    region = CreateDefaultRegion(position.RegionName)
                    _regions.Add(region)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Restores a previously saved vial assignment onto the rack tray. It resets the mapping
        ''' state, reads the saved positions, then empties all three racks. For each position with a
        ''' saved location it checks four things: the vial is present, it still has enough volume,
        ''' its rack supports mix vials when needed, and it is not already tagged for another
        ''' position. Any failed check returns at once, leaving the racks cleared and
        ''' _autoVialMappingDone False.
        ''' </summary>
        Friend Function LoadAndMapSavedPositions(ByVal template As XmlBagCollection, ByVal lockedPositions As Boolean, ByVal rackTray As Solrato.Windows.Forms.RackTray.RackTray) As ReadBagIOPositionsResult
            Dim res As ReadBagIOPositionsResult

            _methodPositions = New MDLMethodPositionList
            _positionAllocator = New MDLMethodPositionAllocator
            _autoVialMappingDone = False

            ' Reading with lockedPositions True lets a changed position count or a missing key
            ' pass; the result read here is what the caller gets back at the end.
            res = BagIOPositions(template, BagIODirection.FromBag, lockedPositions, False)

            ' Only the two outcomes meaning nothing usable was read stop here.
            ' PositionsReadCorrectly and PositionsAddedAfterSave both continue to the vial checks.
            Select Case res
                Case ReadBagIOPositionsResult.NoBagIOPositions
                    Return ReadBagIOPositionsResult.NoBagIOPositions
                Case ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                    Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
            End Select

            rackTray.ReagentRack.ClearContent()
            rackTray.ReagentStationRack.ClearContent()
            rackTray.SampleRack.ClearContent()

            For Each region As MDLMethodPositionRegion In _regions
                For Each positionVariable As MDLMethodPositionVariable In region.PositionVariables

                    ' Positions without a saved location are skipped and get no entry in
                    ' _methodPositions.
                    If Not String.IsNullOrEmpty(positionVariable.SavedPosition) Then

                        Dim vial As Vial
                        Dim methodPosition As MDLMethodPosition

                        Dim savedPosition As String = Nothing
                        ' A fixed position is always placed at its default location, whatever was
                        ' saved.
                        If positionVariable.FixedPosition Then
                            savedPosition = positionVariable.DefaultPosition
                        Else
                            savedPosition = positionVariable.SavedPosition
                        End If

                        If Not rackTray.IsVialPresent(savedPosition) Then
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        End If
                        vial = rackTray.GetVial(savedPosition)

                        ' For example, a position needing 200 whose vial has 150 remaining rejects
                        ' the whole saved mapping, not just that position.
                        If vial.RemainingVolume < positionVariable.Volume Then
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        End If


                        If positionVariable.MixPosition OrElse positionVariable.MixVolume > 0 Then
                            If Not vial.Rack.SupportsMixVials Then
                                Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositionsRackDoesNotMeetRequirements
                            End If
                        End If


                        ' The tag records which position key owns a vial. An untagged vial is
                        ' accepted; a vial tagged with another key would mean two positions
                        ' sharing it.
                        If vial.Tag IsNot Nothing AndAlso CStr(vial.Tag) <> positionVariable.CreateKey() Then
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        End If

                        methodPosition = _positionAllocator.AddPositionWithVial(_methodPositions, positionVariable, positionVariable.CreateKey(), vial)

                        If methodPosition Is Nothing Then
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        End If

                        ' Claiming the vial means setting its tag and adding the position's
                        ' volume, so checks for later positions see this vial as taken and partly
                        ' used; its lock follows the method position's lock.
                        methodPosition.Region = region
                        vial.Locked = methodPosition.Locked
                        vial.Tag = positionVariable.CreateKey()
                        vial.Volume += positionVariable.Volume
                    End If
                Next

            Next

            ' Sort order is read last because it is looked up by each method position's save key,
            ' and those exist only once _methodPositions is filled.
            BagIOPositionOrder(template, BagIODirection.FromBag, False)

            _autoVialMappingDone = True
            Return res
        End Function

        ''' <summary>
        ''' Maps vials by delegating to the given mapper with the current regions, allocator and
        ''' method-position list. With extendRestoredMapping, the list and allocator left by a
        ''' restore are kept so the mapper adds to them; otherwise both start empty. Issues are
        ''' reported through vialMappingIssues. An MDLException from the mapper propagates and
        ''' leaves _autoVialMappingDone False.
        ''' </summary>
        Friend Sub AutoVialMapping(ByVal flags As VialMappingFlags, ByVal rackTray As Solrato.Windows.Forms.RackTray.RackTray, _
         ByVal vialMapper As IVialMapper, ByRef vialMappingIssues As VialMappingIssueList, ByVal lockPositions As Boolean, ByVal extendRestoredMapping As Boolean)

            If Not extendRestoredMapping Then
                _methodPositions = New MDLMethodPositionList
                _positionAllocator = New MDLMethodPositionAllocator
            End If

            _autoVialMappingDone = False

            _vialMapper = vialMapper

            If _log.IsDebugEnabled Then
                _log.Debug("AutoVialMapping")
            End If

            If _log.IsDebugEnabled Then
                _log.Debug("AutoVialMapping: MappVials ")
            End If

            Try
                vialMapper.MapVials(flags, rackTray, _regions, _positionAllocator, _methodPositions, vialMappingIssues, lockPositions, extendRestoredMapping)
            Catch error_ As MDLException
                Throw error_
            End Try

            _autoVialMappingDone = True
        End Sub

        ''' <summary>
        ''' Legacy key format. For example, a position named Std1 used in sub-method Dilute gives
        ''' "Dilute@Std1"; RestorePositionVariable still reads this key when the newer SaveKey is
        ''' missing.
        ''' </summary>
        Friend Function GetPositionSaveKey(ByVal positionVariable As MDLMethodPositionVariable) As String
            Return positionVariable.UsedInSubMethod & "@" & positionVariable.Name
        End Function

        ''' <summary>
        ''' Writes or reads position locations in the "_Positions" bag. Reading when that bag is
        ''' absent returns NoBagIOPositions unless setDefaults is set; in every other case the bag
        ''' is created if needed.
        ''' </summary>
        Friend Function BagIOPositions(ByVal xmlBags As XmlBagCollection, ByVal direction As BagIODirection, Optional ByVal lockedPositions As Boolean = False, Optional ByVal setDefaults As Boolean = False) As ReadBagIOPositionsResult
            Dim positionCountChanged As Boolean = False

            If direction = BagIODirection.FromBag AndAlso Not xmlBags.ContainsBag("_Positions") AndAlso Not setDefaults Then
                Return ReadBagIOPositionsResult.NoBagIOPositions
            End If

            Dim bag As XmlBag = xmlBags.GetOrCreateXmlBag("_Positions")

            If direction = BagIODirection.ToBag Then
                ' to bag
                Dim usedKeys As New Hashtable
                ' The count written here is the method-level list plus the region entries that are not
                ' method-level positions. The read branch computes the same sum, so both sides are counted the same way.
                Dim positionCount As Integer = _positions.Count

                ' Region lists also contain the method-level positions placed there by
                ' MapPositionsToRegions, and the reference check skips them so each variable
                ' counts once. For example, 3 method-level positions plus 2 sub-method positions
                ' in regions gives a _Count of 5.
                For Each region As MDLMethodPositionRegion In _regions
                    For Each position As MDLMethodPositionVariable In region.PositionVariables
                        If Not IsMethodLevelPosition(position) Then
                            positionCount += 1
                        End If
                    Next
                Next
                bag.SetInteger("_Count", positionCount)
                usedKeys.Add("_Count", True)

                ' Every written key is recorded. Hashtable.Add throws if two positions resolve to
                ' the same key, so save keys must be unique across the method and its sub-methods.
                For Each position As MDLMethodPositionVariable In _positions
                    SavePositionVariable(bag, usedKeys, position)
                Next

                For Each region As MDLMethodPositionRegion In _regions
                    For Each position As MDLMethodPositionVariable In region.PositionVariables
                        If Not IsMethodLevelPosition(position) Then
                            SavePositionVariable(bag, usedKeys, position)
                        End If
                    Next
                Next

                ' Keys left by an earlier save for positions that no longer exist are pruned so
                ' the bag matches the current set. They are collected first so the key set is not
                ' changed while it is being walked.
                Dim keysToRemove As New ArrayList

                For Each key As String In bag.Keys
                    If Not usedKeys.ContainsKey(key) Then
                        keysToRemove.Add(key)
                    End If
                Next

                For Each key As String In keysToRemove
                    bag.RemoveItem(key)
                Next
            Else
                ' from bag
                Dim positionCount As Integer = _positions.Count
                Dim savedPositionCount As Integer

                For Each region As MDLMethodPositionRegion In _regions
                    For Each position As MDLMethodPositionVariable In region.PositionVariables
                        If Not IsMethodLevelPosition(position) Then
                            positionCount += 1
                        End If
                    Next
                Next

                ' With setDefaults the saved count is not compared, so a bag with a different
                ' count is still read.
                If setDefaults Then
                    bag.GetLong("_Count", positionCount)
                Else
                    bag.PeekInteger("_Count", savedPositionCount)

                    ' For example, a saved _Count of 4 against a current count of 5 returns
                    ' NotPossibleToUseSavedPositions. With lockedPositions, reading goes on
                    ' instead and the final result is PositionsAddedAfterSave.
                    If savedPositionCount <> positionCount Then
                        If Not lockedPositions Then
                            ' we do not allow number of position to change during run
                            If _log.IsDebugEnabled Then
                                _log.Debug("Different number of positions, skip load:" & " Saved=" & savedPositionCount.ToString & "," & " current=" & positionCount.ToString)
                            End If
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        Else
                            positionCountChanged = True
                        End If
                    End If
                End If

                For Each position As MDLMethodPositionVariable In _positions
                    Dim positionRestored As Boolean
                    positionRestored = RestorePositionVariable(bag, position)

                    ' A position missing from the bag aborts the whole read unless defaults are
                    ' being set or positions are locked.
                    If Not setDefaults AndAlso Not positionRestored AndAlso Not lockedPositions Then
                        Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                    End If
                Next

                ' This loop does not filter out method-level positions, so those are read a second
                ' time from the same keys with the same outcome.
                For Each region As MDLMethodPositionRegion In _regions
                    For Each position As MDLMethodPositionVariable In region.PositionVariables
                        Dim positionRestored As Boolean
                        positionRestored = RestorePositionVariable(bag, position)

                        If Not setDefaults AndAlso Not positionRestored AndAlso Not lockedPositions Then
                            Return ReadBagIOPositionsResult.NotPossibleToUseSavedPositions
                        End If
                    Next
                Next

                If positionCountChanged Then
                    Return ReadBagIOPositionsResult.PositionsAddedAfterSave
                End If

                Return ReadBagIOPositionsResult.PositionsReadCorrectly
            End If

            ' Reached only after writing, so a save reports NoBagIOPositions.
            Return ReadBagIOPositionsResult.NoBagIOPositions
        End Function

        ''' <summary>
        ''' Looks up a position by its SaveKey first, then by the legacy Sub@Name key, and returns
        ''' whether either was found. On a legacy hit the SaveKey is also queried with the restored
        ''' location passed in, and the flag from that call is then overwritten with True. Without a
        ''' SaveKey only the legacy key is used, and SavedPosition changes only when that key
        ''' exists. A stored "_Locked" entry next to the key used overrides the variable's lock.
        ''' </summary>
        Private Function RestorePositionVariable(ByVal bag As XmlBag, ByVal positionVariable As MDLMethodPositionVariable) As Boolean
            Dim positionRestored As Boolean = False
            Dim key As String = ""

            If Not String.IsNullOrEmpty(positionVariable.SaveKey) Then
                Dim oldKey As String = GetPositionSaveKey(positionVariable)

                If bag.ContainsKey(positionVariable.SaveKey) Then
                    key = positionVariable.SaveKey
                    positionVariable.SavedPosition = bag.GetString(key)
                    positionRestored = True
                ElseIf bag.ContainsKey(oldKey) Then
                    key = oldKey
                    positionVariable.SavedPosition = bag.GetString(key)
                    bag.GetString(positionVariable.SaveKey, positionVariable.SavedPosition, positionRestored)
                    positionRestored = True
                Else
                    bag.GetString(positionVariable.SaveKey, positionVariable.Position, positionRestored)
                End If
            Else
                key = GetPositionSaveKey(positionVariable)
                Dim pos As String = bag.GetString(key, positionVariable.Position, positionRestored)

                If positionRestored Then
                    positionVariable.SavedPosition = pos
                End If
            End If

            If bag.ContainsKey(key & "_Locked") Then
                positionVariable.Locked = bag.GetBoolean(key & "_Locked")
            End If

            Return positionRestored
        End Function


        ''' <summary>
        ''' Writes the variable's current Position, not its SavedPosition, together with its lock
        ''' flag under key plus "_Locked", and records both keys so they survive pruning.
        ''' </summary>
        Private Function SavePositionVariable(ByVal bag As XmlBag, ByVal usedKeys As Hashtable, ByVal positionVariable As MDLMethodPositionVariable) As Boolean
            Dim key As String
            If Not String.IsNullOrEmpty(positionVariable.SaveKey) Then
                key = positionVariable.SaveKey
            Else
                key = GetPositionSaveKey(positionVariable)
            End If

            bag.SetString(key, positionVariable.Position)
            usedKeys.Add(key, True)

            bag.SetBoolean(key & "_Locked", positionVariable.Locked)
            usedKeys.Add(key & "_Locked", True)
        End Function


        ''' <summary>
        ''' Compares by reference, so a sub-method position with the same name as a method-level one
        ''' still counts as separate.
        ''' </summary>
        Private Function IsMethodLevelPosition(ByVal positionVariable As MDLMethodPositionVariable) As Boolean
            For Each position As MDLMethodPositionVariable In _positions
                If position Is positionVariable Then
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' Removes every entry of the bag but keeps the bag itself in the collection.
        ''' </summary>
        Friend Sub ClearBagIOPositions(ByVal xmlBags As XmlBagCollection)
            Dim bag As XmlBag = xmlBags.GetOrCreateXmlBag("_Positions")

            bag.Clear()
        End Sub


        ''' <summary>
        ''' Persists or restores each method position's SortIndex in "_PositionOrder", keyed by the
        ''' method position's SaveKey. The result says whether the bag existed before this call,
        ''' since GetOrCreateXmlBag creates it when it is missing.
        ''' </summary>
        Friend Function BagIOPositionOrder(ByVal xmlBags As XmlBagCollection, ByVal direction As BagIODirection, ByVal setDefaults As Boolean) As Boolean
            Dim usedKeys As New Hashtable

            Dim res As Boolean = xmlBags.ContainsBag("_PositionOrder")

            Dim bag As XmlBag = xmlBags.GetOrCreateXmlBag("_PositionOrder")

            ' Only positions that received a vial are written; entries for all other keys are
            ' pruned below.
            If direction = BagIODirection.ToBag Then
                For Each methodPosition As MDLMethodPosition In _methodPositions
                    If methodPosition.Vial IsNot Nothing Then
                        Dim key As String = methodPosition.SaveKey
                        bag.SetInteger(key, methodPosition.SortIndex)
                        usedKeys.Add(key, True)
                    End If
                Next

                Dim keysToRemove As New ArrayList

                For Each key As String In bag.Keys
                    If Not usedKeys.ContainsKey(key) Then
                        keysToRemove.Add(key)
                    End If
                Next

                For Each key As String In keysToRemove
                    bag.RemoveItem(key)
                Next
            Else
                ' Defaults number the positions 0, 1, 2 and so on in list order, ignoring any
                ' saved values.
                If setDefaults Then
                    Dim sortIndex As Integer = 0

                    For Each methodPosition As MDLMethodPosition In _methodPositions
                        methodPosition.SortIndex = sortIndex
                        bag.GetInteger(methodPosition.SaveKey, sortIndex)
                        sortIndex += 1
                    Next
                Else
                    ' A position with no saved entry gets Integer.MaxValue as the value passed for
                    ' the default, which puts it behind any saved index.
                    For Each methodPosition As MDLMethodPosition In _methodPositions
                        methodPosition.SortIndex = bag.GetInteger(methodPosition.SaveKey, Integer.MaxValue)
                    Next
                End If
            End If
            Return res
        End Function

        Friend Sub ClearBagIOPositionOrder(ByVal xmlBags As XmlBagCollection)
            Dim bag As XmlBag = xmlBags.GetOrCreateXmlBag("_PositionOrder")

            bag.Clear()
        End Sub

        ' only save user defined regions so that we can display default regions to the user in the UI, 
        ' even if the user has changed the region settings in the UI
        Friend Sub BackupUserDefinedRegions()
            ' The copy is taken only when the client changed _regions. The flag is then reset, so
            ' repeated reads of ClientDefaultRegions return the same copy until the next client
            ' update.
            If _regions.UpdatedByClient Then
                _defaultRegions = _regions.DeepClone()
                _regions.UpdatedByClient = False
            End If
        End Sub


        ''' <summary>
        ''' Text is produced only when a vial mapping has completed, when positions are ignored, or
        ''' when no positions exist; otherwise it throws
        ''' GenerateMethodCalledBeforeAutoVialMappingDone. The output is a comment header, every
        ''' sub-method's procedure lines, MAIN, the optional system preparation lines, every
        ''' sub-method's main lines each preceded by a blank line, and finally END.
        ''' </summary>
        Private Function GenerateMethod(ByVal runSettings As RunSettings, ByVal ignorePositions As Boolean) As String
            Dim sb As New StringBuilder
            Dim subMethodLines As String

            If _autoVialMappingDone OrElse ignorePositions OrElse Not IsAnyPositionsUsed() Then
                sb.Append("! Generated from Application Wizard")
                sb.Append(Chr(10))
                sb.Append("! Date:    " & Date.Now.ToString("dd-MMM-yyyy"))
                sb.Append(Chr(10))
                sb.Append("! Version: " & System.Windows.Forms.Application.ProductName & "  " & ControlSoftware.ProductVersion)
                sb.Append(Chr(10))
                sb.Append(Chr(10))

                ' Procedures must come before MAIN in the generated text, so they are emitted in a
                ' separate pass over the sub-methods.
                For Each subMeth As MDLSubMethod In _mdlSubMethods.Values
                    subMethodLines = subMeth.ProcedureLines

                    sb.Append(subMethodLines)
                    sb.Append(Chr(10))
                Next

                sb.Append("MAIN")
                sb.Append(Chr(10))

                ' Add system preparation
                If runSettings.SystemPreparation.Enabled Then
                    sb.Append("! System Preparation")
                    sb.Append(Chr(10))
                    ' When preparation is enabled but its lines are not valid, only the comment
                    ' header for it is written.
                    If runSettings.SystemPreparation.IsMethodLinesValid Then
                        sb.Append(runSettings.SystemPreparation.MethodLines)
                        sb.Append(Chr(10))
                    End If
                End If

                For Each subMeth As MDLSubMethod In _mdlSubMethods.Values
                    subMethodLines = Chr(10) & subMeth.MainLines


                    sb.Append(subMethodLines)
                    sb.Append(Chr(10))
                Next

                sb.Append(Chr(10))
                sb.Append("END")
                sb.Append(Chr(10))
                sb.Append(Chr(10))

                ' make sure that all linefeeds return carrige
                sb.Replace(Chr(13) & Chr(10), Chr(10))
                sb.Replace(Chr(13), Chr(10))
                ' The order of these three steps matters. CRLF is first collapsed to LF and lone
                ' CR turned into LF, so this last step sees only LF; for example "a CRLF b CR c
                ' LF" becomes "a LF b LF c LF" and then ends each line with CRLF. Running this
                ' step first would turn an existing CRLF into CR CR LF.
                sb.Replace(Chr(10), Chr(13) & Chr(10))

                ' Cached so the MethodLines property returns the last generated text.
                _methodLines = sb.ToString
                Return MethodLines
            Else
                Throw New MDLException(MDLExceptionType.GenerateMethodCalledBeforeAutoVialMappingDone)
            End If
        End Function


        ''' <summary>
        ''' Built-in names match case-insensitively, but the region takes the enum's own spelling.
        ''' For example, "sample" creates a region named after DefaultRegions.Sample, with the
        ''' Sample rack, small vials and Goldenrod. Any other name becomes an any-rack, any-size
        ''' region with the next palette color.
        ''' </summary>
        Private Function CreateDefaultRegion(ByVal name As String) As MDLMethodPositionRegion
            Dim region As MDLMethodPositionRegion
            Select Case name.ToUpper
                Case DefaultRegions.Sample.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Sample.ToString, RegionRackType.Sample, UseVialSize.Small, FillOrder.Column, System.Drawing.Color.Goldenrod, AnchorPosition.BottomLeft)
                Case DefaultRegions.Reagent.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Reagent.ToString, RegionRackType.Reagent, UseVialSize.Medium, FillOrder.Column, System.Drawing.Color.Tomato, AnchorPosition.BottomRight)
                Case DefaultRegions.Wash.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Wash.ToString, RegionRackType.Reagent, UseVialSize.AnySize, FillOrder.Column, System.Drawing.Color.DarkCyan, AnchorPosition.BottomLeft)
                Case DefaultRegions.Mix.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Mix.ToString, RegionRackType.Sample, UseVialSize.AnySize, FillOrder.Column, System.Drawing.Color.DarkSeaGreen, AnchorPosition.BottomLeft)
                Case DefaultRegions.Predip.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Predip.ToString, RegionRackType.AnyRack, UseVialSize.AnySize, FillOrder.Column, System.Drawing.Color.DeepSkyBlue, AnchorPosition.BottomLeft)
                Case DefaultRegions.Normalize.ToString.ToUpper
                    region = New MDLMethodPositionRegion(DefaultRegions.Normalize.ToString, RegionRackType.Reagent, UseVialSize.Small, FillOrder.Column, System.Drawing.Color.SandyBrown, AnchorPosition.TopRight)
                Case Else
                    ' userdefined region
                    Dim color As System.Drawing.Color = System.Drawing.Color.FromKnownColor(_defaultColors_st(_defaultColorIndex))

                    ' Wraps after the last of the ten colors, so the index goes from 9 back to 0.
                    ' The counter belongs to this instance and advances on every user-defined
                    ' region created.
                    _defaultColorIndex = (_defaultColorIndex + 1) Mod (_defaultColors_st.GetLength(0))
                    region = New MDLMethodPositionRegion(name, RegionRackType.AnyRack, UseVialSize.AnySize, FillOrder.Column, color, AnchorPosition.BottomLeft)
            End Select

            Return region
        End Function

    End Class

End Namespace
