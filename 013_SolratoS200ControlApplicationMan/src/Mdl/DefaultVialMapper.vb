Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms.RackTray

Namespace Mdl
	''' <summary>
	''' Default algorithm to do vial mapping
	''' </summary>
	Public Class DefaultVialMapper
		Implements IVialMapper

		Private Shared _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

		Private _name As String = "DefaultVialMapper"
		Private _description As String = "Default Vial Mapper for Dummies"
		Private _uniquePositionIndex As Integer = 0
		Private _positionVariables As New MDLMethodPositionVariableList()

		''' <summary>
		''' Name of Vial Mapper
		''' </summary>
		Public ReadOnly Property Name() As String Implements Solrato.S200.Control.ApplicationManagement.Mdl.IVialMapper.Name
			Get
				Return "DefaultVialMapper"
			End Get
		End Property
		''' <summary>
		''' Description of vial mapping
		''' </summary>
		Public ReadOnly Property Description() As String Implements Solrato.S200.Control.ApplicationManagement.Mdl.IVialMapper.Description
			Get
				Return "Default vial mapping algoritm"
			End Get
		End Property

		''' <summary>
		''' Creates an add default Vial mapper
		''' </summary>
		Public Sub New()
		End Sub


		''' <summary>
		''' Finds the first unused pool-always vial able to hold the volume and mix volume specified 
		''' by the method position and position variable.
		''' </summary>
		Private Function FindNextFittingPoolAlwaysVial(ByVal methodPosition As MDLMethodPosition, ByVal positionVariable As MDLMethodPositionVariable, ByVal vials As Vials, ByVal startIndex As Integer) As Vial
			Dim index As Integer
			Dim vial As Vial

			For i As Integer = 0 To vials.Count - 1
				' The index wraps, so every vial is visited once, starting at startIndex. With 10
				' vials and startIndex 7 the order is 7, 8, 9, 0 … 6.
				index = (i + startIndex) Mod vials.Count
				vial = vials(index)
				' A vial with no Tag has not been claimed by any position key in this mapping.
				If vial.Tag Is Nothing Then
					If positionVariable Is Nothing Then
						If vial.RemainingVolume < methodPosition.Volume Then
							Continue For
						End If
					Else
						' The candidate must hold the volume pooled so far plus the incoming
						' variable, so the whole pool can move to it.
						If vial.RemainingVolume < methodPosition.Volume + positionVariable.Volume Then
							Continue For
						End If
					End If
					Return vial
				End If
			Next

			Return Nothing

		End Function

		Private Function IsAnyUnusedVialsLeft(ByVal vials As Vials) As Boolean
			For Each vial As Vial In vials
				If vial.Tag Is Nothing Then
					Return True
				End If
			Next

			Return False

		End Function


		''' <summary>
		''' Positions the pool always postion variables in the same vial.
		''' </summary>
		Private Sub PositionPoolAlwaysRegionFromVialsInCollection(ByVal region As MDLMethodPositionRegion, ByVal sortedPositions As MDLMethodPositionVariable(), ByVal vials As Vials, ByVal startIndex As Integer, ByVal mappedPositions As MDLMethodPositionList, ByVal positionAllocator As MDLMethodPositionAllocator, ByVal vialMappingIssues As VialMappingIssueList)
			Dim vial As Vial
			Dim key As String
			Dim positionVariable As MDLMethodPositionVariable

			Dim poolHashtable As New OrderedKeyHashtable

			For Each positionVariable In sortedPositions
				' Mix positions are left out because GeneratePositionKey gives them a unique key,
				' so they can never share a vial.
				If positionVariable.MixPosition = False AndAlso positionVariable.MixVolume = 0 Then
					' Variables already placed by the fixed or default position passes keep their
					' vial.
					If positionVariable.MappedToMethodPosition Is Nothing Then
						key = GeneratePositionKey(positionVariable, region)

						If poolHashtable.ContainsKey(key) Then
							Dim arrayList As ArrayList = CType(poolHashtable(key), ArrayList)
							arrayList.Add(positionVariable)
						Else
							Dim arrayList1 As New ArrayList
							arrayList1.Add(positionVariable)
							poolHashtable.Add(key, arrayList1)
						End If
					End If
				End If
			Next

			' Run through each pool and find vial
			For Each entry As DictionaryEntry In poolHashtable
				Dim positionVariables As ArrayList = CType(entry.Value, ArrayList)
				key = CType(entry.Key, String)
				Dim methodPosition As MDLMethodPosition = Nothing
				' The first variable of a pool opens a method position. Later ones join it while
				' its vial can hold them. Otherwise the pool moves to a larger free vial, or, if
				' none fits, the current vial is closed and a new position is opened.
				For Each positionVariable In positionVariables
					If Not methodPosition Is Nothing Then
						' No vial was found for the current position, so volume keeps accumulating
						' without a capacity check.
						If methodPosition.Vial Is Nothing Then
							methodPosition.PoolPositionVariable(positionVariable)
						Else
							If methodPosition.Vial.UsableVolume >= methodPosition.Volume + positionVariable.Volume Then
								methodPosition.PoolPositionVariable(positionVariable)
							Else
								vial = FindNextFittingPoolAlwaysVial(methodPosition, positionVariable, vials, startIndex)
								If vial Is Nothing Then
									' Closing writes the accumulated volume and the key, so later
									' searches skip this vial.
									methodPosition.Vial.Volume = methodPosition.Volume
									methodPosition.Vial.Tag = key
									' Clearing this makes the block below open a new position for
									' the current variable.
									methodPosition = Nothing
								Else
									' The vial left behind was never tagged, so it stays free for
									' other positions.
									methodPosition.PoolPositionVariable(positionVariable)
									methodPosition.Vial = vial
								End If
							End If
						End If
					End If
					If methodPosition Is Nothing Then
						methodPosition = positionAllocator.AddSplitOrPoolPosition(mappedPositions, positionVariable, key)
						If methodPosition.Vial Is Nothing Then
							' With no position variable given, only the position's own volume is
							' checked.
							methodPosition.Vial = FindNextFittingPoolAlwaysVial(methodPosition, Nothing, vials, startIndex)
							If methodPosition.Vial Is Nothing Then
								If Not vialMappingIssues Is Nothing Then
									If IsAnyUnusedVialsLeft(vials) Then
										vialMappingIssues.Add(VialMappingIssue.CreateNoBigEnoughVialLeftIssue(positionVariable.Content, positionVariable.Volume))
									Else
										vialMappingIssues.Add(VialMappingIssue.CreateNoVialsLeftIssue(positionVariable.Content))
									End If
								End If
							End If
						End If
					End If
				Next

				' Tags are written only once the whole pool has been processed. Until then the
				' chosen vial stays untagged.
				If Not methodPosition.Vial Is Nothing Then
					With methodPosition.Vial
						.Volume = methodPosition.Volume
						.Tag = key
					End With
				End If

			Next

		End Sub

		''' <summary>
		''' Positions of vials in  a specified region and caches the 
		''' gerenarted method postiion in the method position allocator.
		''' </summary>
		''' <param name="vialMappingIssues">
		''' Optional. When specifyed, any vial mapping issue will be reported,
		''' for example if a position variable is not mapped to a vial.
		''' </param>
		Private Function PositionVialsFromCollectionInRegion(ByVal region As MDLMethodPositionRegion, ByVal vials As Vials, ByVal mappedPositions As MDLMethodPositionList, ByVal positionAllocator As MDLMethodPositionAllocator, ByVal vialMappingIssues As VialMappingIssueList) As Boolean
			Dim hasSuccededMapping As Boolean = True
			Dim vial As Vial
			Dim firstVial As Vial
			Dim startVial As Vial = Nothing
			Dim targetUsableVolume As Integer = 0
			Dim startIndex As Integer = 0
			Dim vialIndex As Integer = 0
			Dim i As Integer
			Dim positionVariable As MDLMethodPositionVariable
			Dim vialPosition As MDLMethodPosition
			Dim vialKey As String
			Dim anyUnusedVialFound As Boolean = False
			Dim sortedPositions As MDLMethodPositionVariable()
			Dim preAllocated As Boolean

			' With no vials the start index stays 0, and each position later reports that no vials
			' are left.
			If vials.Count > 0 Then

				' Sort the vials according to anchor position and fill order
				If region.FillOrder = FillOrder.Row Then
					' Row fill order: top anchors sort Y ascending and bottom anchors descending.
					' Left anchors sort X ascending and right anchors descending.
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByRows, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.TopRight, SortOrder.Ascending, SortOrder.Descending))
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByColumns, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.BottomLeft, SortOrder.Ascending, SortOrder.Descending))

					' Find the first vial
					firstVial = vials(0)
					For Each vial In vials
						' Only vials sharing a row or column with the first vial are start
						' candidates. If none of them is unused, startVial stays Nothing.
						If firstVial.X <> vial.X AndAlso firstVial.Y <> vial.Y Then
							Exit For
						End If
						If Not vial.IsUsed Then
							startVial = vial
							Exit For
						End If

					Next

					' Restore vial order
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByRows, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.TopRight, SortOrder.Ascending, SortOrder.Descending))
				Else
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByColumns, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.BottomLeft, SortOrder.Ascending, SortOrder.Descending))
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByRows, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.TopRight, SortOrder.Ascending, SortOrder.Descending))

					' Find the first vial
					firstVial = vials(0)
					For Each vial In vials
						If firstVial.X <> vial.X AndAlso firstVial.Y <> vial.Y Then
							Exit For
						End If
						If Not vial.IsUsed Then
							startVial = vial
							Exit For
						End If
					Next

					' Restore vial order
					vials.Sort(SortOrder.Ascending, VialSortByOptions.ByColumns, IIf(region.AnchorPosition = AnchorPosition.TopLeft OrElse region.AnchorPosition = AnchorPosition.BottomLeft, SortOrder.Ascending, SortOrder.Descending))
				End If

				' If any vial size requirement has been set check if the vial with correct size is avaiable otherwise change the start vial to fit the size requirement.		
				If region.UseVialSize <> UseVialSize.AnySize Then
					' Small sorts by ascending usable volume, the other sizes by descending, so
					' vials(0) has the target size for Small and Large.
					vials.Sort(VialSortByOptions.ByUsableVolume, IIf(region.UseVialSize = UseVialSize.Small, SortOrder.Ascending, SortOrder.Descending))
					targetUsableVolume = vials(0).UsableVolume

					' For Medium the target is the first size below the largest, and startIndex
					' counts up to the index where it starts. Usable volumes 2000, 2000, 1500, 1000
					' give target 1500 and index 2.
					If region.UseVialSize = UseVialSize.Medium Then
						For Each vial In vials
							If vial.UsableVolume <> targetUsableVolume Then
								targetUsableVolume = vial.UsableVolume
								Exit For
							End If

							startIndex += 1
						Next
					End If

					' A start vial of the wrong size is dropped, so the search starts at the first
					' vial of the target size.
					If Not startVial Is Nothing Then
						If startVial.UsableVolume <> targetUsableVolume Then
							startVial = Nothing
						End If
					End If
				End If

				' With a start vial, the search starts at that vial's index in the current sort
				' order.
				If Not startVial Is Nothing Then
					For i = 0 To vials.Count - 1
						vialIndex = (i + startIndex) Mod vials.Count
						vial = vials(vialIndex)
						If vial Is startVial Then
							startIndex = vialIndex
							Exit For
						End If
					Next
				End If
			End If

			sortedPositions = region.GetSortedPositionArray()

			' The pool-always pass runs first so its vials carry tags, and the per-variable search
			' below skips them.
			If region.Pooling = PositionPooling.Always Then
				PositionPoolAlwaysRegionFromVialsInCollection(region, sortedPositions, vials, startIndex, mappedPositions, positionAllocator, vialMappingIssues)
			End If

			' Run through each position and find vial
			For Each positionVariable In sortedPositions

				' Generate position key
				vialKey = GeneratePositionKey(positionVariable, region)

				If positionVariable.MappedToMethodPosition Is Nothing Then
					vialPosition = positionAllocator.AddSplitOrPoolPosition(mappedPositions, positionVariable, vialKey)
					preAllocated = False
				Else
					' Variable preallocated to vial position
					vialPosition = positionVariable.MappedToMethodPosition
					' Preallocated positions already had their volume added in MapVials, which is
					' why the volume step below skips them.
					preAllocated = True
				End If

				vialPosition.Region = region

				' A position already holding a vial was either preallocated or shares a pooled key
				' with an earlier variable.
				If vialPosition.Vial Is Nothing Then

					anyUnusedVialFound = False

					' Find the first unused vial that we can use starting first by the start vial
					For i = 0 To vials.Count - 1
						vialIndex = (i + startIndex) Mod vials.Count
						vial = vials(vialIndex)

						If vial.Tag Is Nothing Then

							anyUnusedVialFound = True

							If vialPosition.MixPosition OrElse vialPosition.MixVolume > 0 Then
								' MixVolume must be at least Volume. Otherwise this throws, and
								' MapVials catches it, which stops all further mapping.
								If vialPosition.MixVolume - vialPosition.Volume < 0 Then
									Throw New MDLException(MDLExceptionType.UsedMoreVolumeThanAvailableInMixPosition)
								ElseIf vial.MaxVolume >= vialPosition.MixVolume AndAlso vial.MinVolume <= vialPosition.MixVolume - vialPosition.Volume AndAlso vial.Rack.SupportsMixVials Then
									vialPosition.Vial = vial
									vial.Tag = vialKey
									vial.Volume = vialPosition.Volume
									vial.MixVolume = vialPosition.MixVolume
									Exit For
								End If
							ElseIf vial.RemainingVolume >= vialPosition.Volume Then
								vialPosition.Vial = vial
								vial.Tag = vialKey
								vial.Volume = vialPosition.Volume
								Exit For
							End If
						End If
					Next
					If vialPosition.Vial Is Nothing Then
						' Any unplaced position makes the region fail, which sends
						' PositionVialsInRegion on to the other rack.
						hasSuccededMapping = False

						If Not vialMappingIssues Is Nothing Then
							If anyUnusedVialFound Then
								If vialPosition.MixPosition OrElse vialPosition.MixVolume > 0 Then
									vialMappingIssues.Add(VialMappingIssue.CreateNoFittingMixVialLeftIssue(positionVariable.Content, positionVariable.MixVolume, positionVariable.Volume))
								Else
									vialMappingIssues.Add(VialMappingIssue.CreateNoBigEnoughVialLeftIssue(positionVariable.Content, positionVariable.Volume))
								End If
							Else
								vialMappingIssues.Add(VialMappingIssue.CreateNoVialsLeftIssue(positionVariable.Content))
							End If
						End If
					End If

				Else
					If Not preAllocated Then
						' Add volume to previously generated key
						vialPosition.Vial.Volume += positionVariable.Volume
					End If
				End If

			Next

			Return hasSuccededMapping

		End Function
		''' <summary>
		''' Positions of vials in a specified region and caches the 
		''' gerenarted method postiion in the method position allocator.
		''' </summary>
		''' <remarks>
		''' The order of the selected vials depends on the following:
		'''  - Anchor position specified in the region
		'''  - Fill order specified in the region
		'''  - If any vial size is required in the region check if the vial with required size is available in the region Ie Sample Rack.
		'''    If so, set the start vial from available vials in the required vial size
		'''  - Select the next unused vial fitting the position variable volume as the only one available from the available vials
		'''  - If the vial fitting the next position variable volume is a not the next available fold the available vials order 
		'''    arrays so the vial start index is the selected vial.
		'''  
		''' </remarks>
		Private Sub PositionVialsInRegion(ByVal region As MDLMethodPositionRegion, ByVal rackTray As RackTray, ByVal mappedPositions As MDLMethodPositionList, ByVal positionAllocator As MDLMethodPositionAllocator, ByVal vialMappingIssues As VialMappingIssueList)
			Dim firstVials As Vials
			Dim secondVials As Vials = Nothing


			Select Case region.Rack

				' The region's own rack is tried first and the other rack is the fallback. If the
				' own rack is empty, all vials of the tray are used.
				Case RegionRackType.Reagent
					If rackTray.ReagentRack.IsEmpty Then
						firstVials = rackTray.Vials
					Else
						firstVials = rackTray.ReagentRack.Vials
						If Not rackTray.SampleRack.IsEmpty Then
							secondVials = rackTray.SampleRack.Vials
						End If
					End If

				Case RegionRackType.Sample

					If rackTray.SampleRack.IsEmpty Then
						firstVials = rackTray.Vials
					Else
						firstVials = rackTray.SampleRack.Vials
						If Not rackTray.ReagentRack.IsEmpty Then
							secondVials = rackTray.ReagentRack.Vials
						End If
					End If

				Case Else
					firstVials = rackTray.Vials
			End Select


			If secondVials Is Nothing Then
				PositionVialsFromCollectionInRegion(region, firstVials, mappedPositions, positionAllocator, vialMappingIssues)
			Else
				' The first pass gets no issue list, so only failures from the fallback rack are
				' reported.
				If Not PositionVialsFromCollectionInRegion(region, firstVials, mappedPositions, positionAllocator, Nothing) Then
					PositionVialsFromCollectionInRegion(region, secondVials, mappedPositions, positionAllocator, vialMappingIssues)
				End If
			End If
		End Sub

		''' <summary>
		''' Maps position variables, part of a method position region, to vials, ie Sample Rack,
		''' in specified rack tray.
		''' </summary>
		''' <param name="flags">Flags specifying some special parameters in vial mapping</param>
		''' <param name="rackTray">RackTray containing vials to map position variables</param>
		''' <param name="regions">Regions and variables to map</param>
		''' <param name="positionAllocator">
		''' Position allocator to create a MDLMethodPosition containing 
		''' a unique key and vial to corresponding position variable and vial
		''' </param>
		''' <param name="mappedPositions">MDLMethodPositionList used to store all the positions being mapped</param>
		''' <param name="vialMappingIssues">ParameterIssues to report any error occured during vial mapping</param>
		''' <param name="lockPositions">Lock all positions making the default positions</param>
		''' <param name="extendRestoredMapping">Only map those variables without a mapped position</param>
		Public Sub MapVials(ByVal flags As VialMappingFlags, ByVal rackTray As RackTray, ByVal regions As MDLMethodPositionRegionList, ByVal positionAllocator As MDLMethodPositionAllocator, ByRef mappedPositions As MDLMethodPositionList, ByRef vialMappingIssues As VialMappingIssueList, ByVal lockPositions As Boolean, ByVal extendRestoredMapping As Boolean) Implements Solrato.S200.Control.ApplicationManagement.Mdl.IVialMapper.MapVials
			Dim position As MDLMethodPosition
			Dim vial As Vial
			Dim key As String
			Dim region As MDLMethodPositionRegion
			Dim positionVariable As MDLMethodPositionVariable
			Dim positionQualified As Boolean

			vial = Nothing
			key = Nothing

			' The issue list is always replaced, so issues from an earlier call are dropped.
			vialMappingIssues = New VialMappingIssueList
			' The counter restarts per call, so unique keys are only distinct within one mapping.
			_uniquePositionIndex = 0
			_positionVariables = New MDLMethodPositionVariableList

			For Each region In regions
				For Each positionVariable In region.PositionVariables
					' lockPositions locks every variable, so the flag checks below can never skip
					' it.
					If lockPositions AndAlso Not positionVariable.Locked Then
						positionVariable.Locked = True
					End If
					If positionVariable.UsedInSubMethod Is Nothing Then
						_positionVariables.Add(positionVariable)

					Else
						_positionVariables.Add(positionVariable, positionVariable.UsedInSubMethod)
					End If
				Next
			Next


			If _positionVariables.Count > 0 AndAlso rackTray.ReagentRack.IsEmpty() AndAlso rackTray.SampleRack.IsEmpty() Then
				' Mapping still continues after this issue, so each position also reports its own
				' issue.
				vialMappingIssues.Add(VialMappingIssue.CreaetNoVialsAvailableIssue())
			End If

			Try

				' Map fixed positions
				_uniquePositionIndex = 0

				' A full remap clears rack content. Extending keeps the restored vials and
				' positions.
				If Not extendRestoredMapping Then
					mappedPositions = New MDLMethodPositionList
					' Clear all positions and consequently vial content
					rackTray.ReagentRack.ClearContent()
					rackTray.ReagentStationRack?.ClearContent()
					rackTray.SampleRack.ClearContent()

				End If

				' Clear all mapped to method position pointers in variables
				For Each positionVariable In _positionVariables
					' When extending, only variables with a saved position keep their mapped
					' position.
					If Not extendRestoredMapping OrElse (extendRestoredMapping AndAlso String.IsNullOrEmpty(positionVariable.SavedPosition)) Then
						positionVariable.MappedToMethodPosition = Nothing
					End If
				Next

				For Each positionVariable In _positionVariables
					' Since And binds tighter than OrElse, this reads: not extending, or extending
					' and still unmapped.
					If Not extendRestoredMapping OrElse extendRestoredMapping And positionVariable.MappedToMethodPosition Is Nothing Then
						' Locked variables always use their predefined position. Unlocked ones use
						' it unless IgnorePredefinedPositions is set.
						If positionVariable.Locked OrElse (flags And VialMappingFlags.IgnorePredefinedPositions) <> VialMappingFlags.IgnorePredefinedPositions Then
							If positionVariable.FixedPosition AndAlso positionVariable.IsDefaultPositionAvailable() Then

								If rackTray.IsVialPresent(positionVariable.DefaultPosition) Then
									vial = rackTray.GetVial(positionVariable.DefaultPosition)
									key = GeneratePositionKey(positionVariable, regions(positionVariable.RegionName))

									'If fixed position of the variable used in method component is multiple params 
									'then vial may not have proper mix volume (size) for all the params.
									'We give the error here. This case also possible in normal method where one variable used more than once
									'with different params

									positionQualified = True
									' A tag equal to this key means a pooled share. Any other tag
									' is a conflict.
									If Not vial.Tag Is Nothing AndAlso CStr(vial.Tag) <> key Then
										vialMappingIssues.Add(VialMappingIssue.CreateFixedVialAlreadyUsedIssue(vial, positionVariable.Content))
										positionQualified = False
									ElseIf positionVariable.MixPosition Or positionVariable.MixVolume > 0 Then

										If Not vial.Rack.SupportsMixVials Then
											vialMappingIssues.Add(VialMappingIssue.CreateFixedVialRackDoesNotSupportMix(vial))
											positionQualified = False
										ElseIf vial.MaxVolume < positionVariable.MixVolume Then
											vialMappingIssues.Add(VialMappingIssue.CreateFixedVialMaxVolumeTooLowForMixIssue(vial, positionVariable.Content, positionVariable.MixVolume))
											positionQualified = False
										ElseIf vial.MinVolume > positionVariable.MixVolume - positionVariable.Volume Then
											vialMappingIssues.Add(VialMappingIssue.CreateFixedVialDeadVolumeTooBigForMixIssue(vial, positionVariable.Content, positionVariable.MixVolume - positionVariable.Volume))
											positionQualified = False
										End If

									ElseIf vial.RemainingVolume < positionVariable.Volume Then
										' The issue reports the shortfall. Remaining 200 with 350
										' needed reports 150.
										vialMappingIssues.Add(VialMappingIssue.CreateOutOfVolumeInFixedVialIssue(vial, positionVariable.Content, positionVariable.Volume - vial.RemainingVolume))
										positionQualified = False
									End If
								Else
									vialMappingIssues.Add(VialMappingIssue.CreateCannotFindFixedVialIssue(positionVariable.DefaultPosition, positionVariable.Content))
									positionQualified = False
								End If

								If positionQualified Then
									' Position, vial volume and tag are set together, so the
									' region pass treats this vial as taken.
									position = positionAllocator.AddPositionWithVial(mappedPositions, positionVariable, key, vial)
									vial.Volume += positionVariable.Volume
									position.Vial = vial
									vial.Tag = position.Key
								End If
							End If
						End If
					End If
				Next

				' Map all but default positions
				For Each positionVariable In _positionVariables
					If Not extendRestoredMapping OrElse extendRestoredMapping And positionVariable.MappedToMethodPosition Is Nothing Then
						' Locked variables always use their default position. Unlocked ones use it
						' unless IgnoreDefaultPositions is set.
						If positionVariable.Locked OrElse (flags And VialMappingFlags.IgnoreDefaultPositions) <> VialMappingFlags.IgnoreDefaultPositions Then
							If Not positionVariable.FixedPosition AndAlso positionVariable.IsDefaultPositionAvailable() AndAlso rackTray.IsVialPresent(positionVariable.DefaultPosition) Then
								vial = rackTray.GetVial(positionVariable.DefaultPosition)

								' Default position must be an empty vial or of suitable volume
								positionQualified = False
								If positionVariable.MixPosition Or positionVariable.MixVolume > 0 Then
									If vial.MaxVolume >= positionVariable.MixVolume AndAlso vial.MinVolume <= positionVariable.MixVolume - positionVariable.Volume AndAlso vial.Rack.SupportsMixVials Then
										positionQualified = True
									End If
								Else
									If vial.RemainingVolume >= positionVariable.Volume Then
										positionQualified = True
									End If
								End If
								If positionQualified Then
									' Check if the vial already has been used by other position variables.
									key = GeneratePositionKey(positionVariable, regions(positionVariable.RegionName))
									If vial.Tag Is Nothing OrElse CStr(vial.Tag) = key Then
										position = positionAllocator.AddPositionWithVial(mappedPositions, positionVariable, key, vial)
										vial.Tag = position.Key
										vial.Volume += positionVariable.Volume
									End If
								End If
							End If
						End If
					End If
				Next


				' Regions are placed in list order, so earlier regions claim free vials first.
				For Each region In regions
					PositionVialsInRegion(region, rackTray, mappedPositions, positionAllocator, vialMappingIssues)
				Next

			Catch ex As Exception
				' Any exception stops the remaining mapping. Positions already placed stay as they
				' are.
				ControlSoftware.ShowExceptionMessage(ex)
			End Try

		End Sub

		''' <summary>
		''' Returns the name of vial mapper
		''' </summary>
		Public Overrides Function ToString() As String
			Return _name
		End Function

		''' <summary>
		''' Generates a key based on for the postion variable. The key is used
		''' in the method position to identify a unique vial. If the posistion variable
		''' casn be pooled the part of the key containing the position variable key will be
		''' returned.
		''' </summary>
		''' <param name="region">Region </param>
		Private Function GeneratePositionKey(ByVal positionVariable As MDLMethodPositionVariable, ByVal region As MDLMethodPositionRegion) As String

			Dim canBePooled As Boolean

			' A pooling value outside these three leaves canBePooled False.
			Select Case region.Pooling
				Case PositionPooling.Default
					canBePooled = positionVariable.Pool
				Case PositionPooling.Always
					canBePooled = True
				Case PositionPooling.Never
					canBePooled = False
			End Select

			' If not can be pooled create a unique position key
			If canBePooled = False OrElse positionVariable.MixPosition OrElse positionVariable.MixVolume > 0 Then
				' The counter suffix makes the key new on every call, so such a key never matches
				' an existing vial tag.
				Dim stringBuilder As New Text.StringBuilder(positionVariable.CreateKey)
				stringBuilder.Append(Chr(13))
				_uniquePositionIndex += 1
				stringBuilder.Append(_uniquePositionIndex.ToString)
				Return stringBuilder.ToString
			Else
				Return positionVariable.CreateKey()
			End If

		End Function

	End Class

End Namespace
