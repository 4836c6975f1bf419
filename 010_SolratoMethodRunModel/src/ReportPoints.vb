Option Explicit On

Imports System.Text.RegularExpressions
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement

''' <summary>
''' Holds the report points of one cycle in run order, as defined by IsReportPointBefore, keyed
''' by their generated id. Add, Update and Load all insert through that ordering, so the list
''' order is the order the points run in.
''' </summary>
Friend Class ReportPoints

#Region "Members"
	''' <summary>
	''' Key is the report point id and value is the ReportPoint. Reset sets this to Nothing, and
	''' only RemoveAllReportPoints guards against that.
	''' </summary>
	Private _reportPointsCollection As KeyValueList
	Private _cycleRef As Cycle
	Private _idGenerator As IdGenerator
	Private _reportPointType As ReportPointModel
	''' <summary>
	''' Shared, so every new instance reassigns the same logger. The value comes from the
	''' declaring type, so it is the same each time.
	''' </summary>
	Private Shared _log As log4net.ILog

	' Constants 
	Private Const _REPORT_POINTS_SECTION_NAME As String = "reportPoints"
	Private Const _REPORT_POINT_SECTION_NAME As String = "reportPoint"

	Friend Enum ReportPointModel
		NoReportPoints
		RelateToPreviousBaseLine
	End Enum
#End Region

#Region "Public and Friend Methods"

	''' <summary>
	''' Construcor
	''' </summary>
	''' <param name="cycleRef"></param>
	''' <param name="reportPointType"></param>
	Friend Sub New(ByVal cycleRef As Cycle, ByVal reportPointType As ReportPointModel)
		_reportPointsCollection = New KeyValueList
		_cycleRef = cycleRef
		' Load restores this generator's saved state, so ids created after a load carry on
		' from the saved state instead of starting over.
		_idGenerator = New IdGenerator("ReportPoint", 1L)
		_reportPointType = reportPointType
		_log = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
	End Sub

	''' <summary>
	''' Allow to a report point. Report point will be inserted taking in account the logical order.
	''' (Further information is provide in the method document).
	''' </summary>
	''' <param name="rptItem"></param>
	''' <returns>Id of the inserted report point</returns>
	Friend Function Add(ByVal rptItem As ReportPoint) As String
		' Any id already set on the item is overwritten, so callers must use the returned id.
		rptItem.id = _idGenerator.GetNextId()
		If Me.AddPRT(rptItem) Then Return rptItem.id Else Return Nothing
	End Function

	''' <summary>
	''' Used only by Load. Loaded points keep their saved ids. A point whose name already exists
	''' exactly (case-sensitive) is skipped, while a point with no name is still added.
	''' </summary>
	Private Function AddDuringLoad(ByVal rptItem As ReportPoint) As Boolean
		Dim blnResult As Boolean

		If Not rptItem.name Is Nothing AndAlso Me.NameExists(rptItem.name) Then
			blnResult = False
		Else
			blnResult = AddPRT(rptItem)
		End If

		Return blnResult
	End Function

	''' <summary>
	''' Allow to update a report point. This method does not support update the id of the
	''' report point.
	''' Report point will be inserted taking in account the logical order.
	''' (Further information is provide in the method document).
	''' </summary>
	''' <param name="rptItem"></param>
	''' <returns></returns>
	Friend Function Update(ByVal rptItem As ReportPoint) As Boolean
		Dim currentReportPoint As ReportPoint
		Dim aux As ReportPoint
		Dim removeIndex As Integer


		' Check if item exist
		aux = _reportPointsCollection.ItemValue(rptItem.id)
		If aux Is Nothing Then
			_log.Info("Update (1): It is not possible to update the report point, becuase it does not exist.")
			Return False
		Else
			' Check if the name change
			If String.Compare(rptItem.name, aux.name) <> 0 Then
				' Check if new name does not exist
				If Me.NameExists(rptItem.name) Then
					' NameExists(String) is case-sensitive, so renaming to another point's
					' name in a different case passes here and is only reported later by
					' Verify.
					Return False
				End If
			End If
		End If

		' Remove item from current position
		removeIndex = _reportPointsCollection.IndexOf(rptItem.id)
		' The id was found by ItemValue above. This second lookup gives the index needed to
		' restore the old item if reinsertion fails.
		If removeIndex = -1 Then
			_log.Info("Update (2): It is not possible to update the report point, becuase it does not exist.")
			Return False
		Else
			If Not _reportPointsCollection.Remove(rptItem.id) Then
				_log.Info("Update (3): It is not possible to remove the report point.")
				Return False
			End If
		End If

		' Insert item in new position
		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			' Inserts before the first point that the updated one must precede, which puts it
			' after any points with an equal ordering key. If it precedes none, it is appended
			' below.
			currentReportPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If IsReportPointBefore(rptItem, currentReportPoint) Then
				' Insert new element
				If Not _reportPointsCollection.Insert(_reportPointsCollection.IndexOf(currentReportPoint.id), rptItem.id, rptItem) Then
					' Restore old element
					If Not _reportPointsCollection.Insert(removeIndex, aux.id, aux) Then
						' Neither the updated item nor the old one is in the list at this
						' point, so the report point is lost and the exception signals it.
						_log.Error("Update: It is not possible to insert the updated item neither the restore the old item")
						Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to update current item")
					Else
						' The old item is back at its former index, so the list is unchanged.
						_log.Info("Update (4): It is not possible to update the report point.")
						Return False
					End If
				Else
					Return True
				End If
			End If
		Next

		' Item was the last one.
		If _reportPointsCollection.Add(rptItem.id, rptItem) = -1 Then
			' Restore old element
			If Not _reportPointsCollection.Insert(removeIndex, aux.id, aux) Then
				_log.Error("Update: It is not possible to add the updated item neither to insert the restore the old item")
				Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to update current item")
			Else
				_log.Info("Update (5): It is not possible to update the report point.")
				Return False
			End If
		End If
		Return True

	End Function

	''' <summary>
	''' Sort internal report point list taking in account the current cycle status.
	''' This method is used to re-sort the report point list when a new command was
	''' inserted or taken away 
	''' </summary>
	''' <returns></returns>
	Friend Function SortReportPointList() As Boolean
		Dim auxCollection As New KeyValueList
		Dim currentReportPoint As ReportPoint

		' With NoReportPoints the list is left untouched and True is returned.
		If reportPointType = ReportPointModel.NoReportPoints Then
			Return True
		End If

		For i As Integer = 0 To (_reportPointsCollection.Count - 1)

			currentReportPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			Dim insertIndex As Integer = -1
			For j As Integer = 0 To (auxCollection.Count - 1)
				If IsReportPointBefore(currentReportPoint, CType(auxCollection.Item(j).Value, ReportPoint)) Then
					insertIndex = j
					Exit For
				End If
			Next
			Dim inserted As Boolean
			If insertIndex >= 0 Then
				inserted = auxCollection.Insert(insertIndex, currentReportPoint.id, currentReportPoint)
			Else
				inserted = (auxCollection.Add(currentReportPoint.id, currentReportPoint) <> -1)
			End If
			' A failed add throws instead of returning False, so the original list is kept
			' because it is only replaced on success.
			If Not inserted Then
				_log.Error("SortReportPointList: It is not possible to add the report point to the sorted collection")
				Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to add current item")
			End If

		Next

		_reportPointsCollection = auxCollection
		Return True

	End Function

	''' <summary>
	''' Gets a report point for a given id, or null if it does not exist.
	''' </summary>
	''' <param name="reportPointId"></param>
	''' <returns></returns>
	Friend Function GetReportPoint(ByVal reportPointId As String) As ReportPoint
		Dim rPoint As ReportPoint

		' Linear scan with an exact, case-sensitive id match.
		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			rPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If String.Compare(rPoint.id, reportPointId) = 0 Then
				Return rPoint
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Gets a list of report points 
	''' </summary>
	''' <returns></returns>
	Friend Function GetReportPoints() As ArrayList
		Dim reportPoints As New ArrayList()
		Dim currentRp As ReportPoint

		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			currentRp = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			reportPoints.Add(currentRp)
		Next

		Return reportPoints

	End Function

	''' <summary>
	''' Removes a report point
	''' </summary>
	''' <param name="reportPointId"></param>
	''' <returns></returns>
	Friend Function Remove(ByVal reportPointId As String) As Boolean
		' Returns whatever KeyValueList.Remove returns. An unknown id is not logged here.
		Return _reportPointsCollection.Remove(reportPointId)
	End Function

	''' <summary>
	''' Removes all report points
	''' </summary>
	Friend Sub RemoveAllReportPoints()
		' Reset leaves the collection as Nothing, so this is the one member that is still
		' callable after Reset.
		If Not _reportPointsCollection Is Nothing Then
			_reportPointsCollection.Clear()
		End If
	End Sub

	''' <summary>
	''' Removes all report points for a given cmd
	''' </summary>
	''' <returns></returns>
	Friend Function RemoveAllReportPointsForCommand(ByVal commandId As String) As Boolean
		Dim reportPoints As ArrayList

		reportPoints = GetReportPointForCommand(commandId)
		' Nothing means the command has no points, which counts as success.
		If reportPoints Is Nothing Then
			Return True
		End If

		' Stops at the first failed removal. Points already removed stay removed, so a False
		' result can mean a partial removal.
		For i As Integer = 0 To (reportPoints.Count - 1)
			If Not Me.Remove(CType(reportPoints.Item(i), ReportPoint).id) Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Gets a report point for a given cmd, or null if it does not exist.
	''' </summary>
	''' <param name="cmdId"></param>
	''' <returns></returns>
	Friend Function GetReportPointForCommand(ByVal cmdId As String) As ArrayList
		Dim reportPoints As New ArrayList
		Dim rPoint As ReportPoint
		Dim count As Integer = 0

		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			rPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If String.Compare(rPoint.commandId, cmdId) = 0 Then
				reportPoints.Add(rPoint)
				count += 1
			End If
		Next

		' Returns Nothing rather than an empty list, so callers must check for Nothing. The
		' subset is ignored, so points of every subset of the command are returned.
		If count = 0 Then
			Return Nothing
		Else
			Return reportPoints
		End If
	End Function

	''' <summary>
	''' Gets a report point for a given cmd, which are relative to the
	''' subsets SS, AS for a condition command 
	''' </summary>
	''' <returns></returns>
	Friend Function GetReportPointForCommandAndGivenSubSet(ByVal cmdId As String, ByVal commandSubSet As String) As ArrayList
		Dim reportPoints As New ArrayList
		Dim rPoint As ReportPoint
		Dim count As Integer = 0

		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			rPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If String.Compare(rPoint.commandId, cmdId) = 0 _
			AndAlso String.Compare(rPoint.commandSubSet, commandSubSet) = 0 Then
				reportPoints.Add(rPoint)
				count += 1
			End If
		Next

		' Both the command id and the subset must match exactly. Returns Nothing when there
		' are no matches.
		If count = 0 Then
			Return Nothing
		Else
			Return reportPoints
		End If
	End Function

	''' <summary>
	''' Indicates if a report point need to be insert before a given report point.
	''' This method will bse used only while inserting new report points or while
	''' updating a report point
	''' </summary>
	''' <param name="reportPointItem">Report Point to be check</param>
	''' <param name="compareReportPoint">Current Report Point to be compared</param>
	''' <returns></returns>
	''' <remarks>
	''' Follow the next logic: 
	''' 1. First, use the logical order of commands within the method.
	''' 2. If both report points refers to the same command use Start/End information
	''' an insert the start report point before the end one. 
	''' 3. If both report points refers to the same command and they have the
	'''    same start/end information the check the before/after flag.
	''' 4. If both report points refers to the same command and they have the
	'''    same start/end and before/after information use the time.
	''' </remarks>
	Friend Function IsReportPointBefore(ByVal reportPointItem As ReportPoint, ByVal compareReportPoint As ReportPoint) As Boolean
		' Verify command position in the whole cycle
		If _cycleRef.GetInjectionOrderNumber(reportPointItem.commandId, reportPointItem.commandSubSet) _
		  < _cycleRef.GetInjectionOrderNumber(compareReportPoint.commandId, compareReportPoint.commandSubSet) Then
			' The injection order of command and subset decides first. After that, injectStart
			' precedes injectEnd, and then before precedes after. When all keys are equal the
			' result is False, so a new point goes after existing equals.
			Return True
		ElseIf _cycleRef.GetInjectionOrderNumber(reportPointItem.commandId, reportPointItem.commandSubSet) _
			  > _cycleRef.GetInjectionOrderNumber(compareReportPoint.commandId, compareReportPoint.commandSubSet) Then
			Return False
		Else ' Both report points reffer to the same command, therefore we need to verify the star/end time
			If (reportPointItem.startEnd = ReportPoint.TypeStartEnd.injectStart _
			  And compareReportPoint.startEnd = ReportPoint.TypeStartEnd.injectEnd) Then
				Return True
			ElseIf (reportPointItem.startEnd = ReportPoint.TypeStartEnd.injectEnd _
				   And compareReportPoint.startEnd = ReportPoint.TypeStartEnd.injectStart) Then
				Return False
			Else ' Both report points reffer to the same start/end time, therefore we need to verify the before/after time
				If (reportPointItem.beforeAfter = ReportPoint.TypeBeforeAfter.before _
				   And compareReportPoint.beforeAfter = ReportPoint.TypeBeforeAfter.after) Then
					Return True
				ElseIf (reportPointItem.beforeAfter = ReportPoint.TypeBeforeAfter.after _
					  And compareReportPoint.beforeAfter = ReportPoint.TypeBeforeAfter.before) Then
					Return False
				Else ' Both report points reffer to the same before/after time, therefore we need to verify the time
					' For before points a larger time is earlier in the run, so before 5
					' precedes before 2. For after points, after 1 precedes after 3. An
					' undefined beforeAfter on both points falls into the after rule.
					If reportPointItem.beforeAfter = ReportPoint.TypeBeforeAfter.before Then
						' If both are defined as before, report point with the biggest time should be place first
						If reportPointItem.time > compareReportPoint.time Then
							Return True
						Else
							Return False
						End If
					Else
						' If both are defined as after, report point with the smallest time should be place first
						If reportPointItem.time < compareReportPoint.time Then
							Return True
						Else
							Return False
						End If
					End If
				End If
			End If
		End If

	End Function

	''' <summary>
	''' Gets a value indicating whether a report point relates
	''' to a given one.
	''' </summary>
	''' <param name="reportPointItem"></param>
	''' <param name="reportPointToCheck"></param>
	''' <returns></returns>
	Friend Shared Function RelatesToGivenReportPoint(ByVal reportPointItem As ReportPoint, ByVal reportPointToCheck As ReportPoint) As Boolean
		' String.Compare treats two Nothing values as equal, so a point with no relativeTo
		' matches a point whose id is Nothing.
		If String.Compare(reportPointItem.relativeTo, reportPointToCheck.id) = 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Gets the MDL code for a report point.
	''' Start and end time are only need in case of injectStart or injectEnd
	''' respectively. In case of other start/end option values, these values
	''' will be ignored
	''' </summary>
	''' <param name="reportPointItem"></param>
	''' <param name="startTime"></param>
	''' <param name="endTime"></param>
	''' <returns></returns>
	Friend Shared Function GetReportPointMDLCode(ByVal reportPointItem As ReportPoint, ByVal startTime As String, ByVal endTime As String) As String
		Dim commandLine As String
		Dim beforeAfterPart As String
		Dim rpPart As String

		Debug.Assert(Not reportPointItem Is Nothing)

		commandLine = ""
		beforeAfterPart = ""
		rpPart = ""

		If reportPointItem.startEnd = ReportPoint.TypeStartEnd.injectStart _
			And Not (startTime Is Nothing) Then
			' The RPOFS line is emitted only when the matching start or end time is supplied.
			' It is written as the first line of the returned text.
			commandLine = "RPOFS " & startTime & System.Environment.NewLine
		ElseIf reportPointItem.startEnd = ReportPoint.TypeStartEnd.injectEnd _
			   And Not (endTime Is Nothing) Then
			commandLine = "RPOFS " & endTime & System.Environment.NewLine
		End If

		If reportPointItem.baseline = ReportPoint.TypeBaseLine.yes Then
			rpPart = "-b"
		End If
		If reportPointItem.beforeAfter = ReportPoint.TypeBeforeAfter.before Then
			' The name is placed inside double quotes without escaping. VerifyReportPointName
			' does not allow a double quote, so a verified name cannot break the quoting.
			beforeAfterPart = commandLine & "-" & CStr(reportPointItem.time) & " RPOINT """ & reportPointItem.name & """ " & rpPart
		End If
		If reportPointItem.beforeAfter = ReportPoint.TypeBeforeAfter.after Then
			beforeAfterPart = commandLine & CStr(reportPointItem.time) & " RPOINT """ & reportPointItem.name & """ " & rpPart
		End If
		' Example: injectStart with startTime "10", before, time 5, name A, baseline set and
		' window 3 gives "RPOFS 10", a newline, then -5 RPOINT "A" -b -w3. Without baseline
		' there are two spaces before -w. With an undefined beforeAfter, only " -w3" is
		' returned and the RPOFS line is dropped.
		Return beforeAfterPart & " -w" & CStr(reportPointItem.windowSet)

	End Function

	''' <summary>
	''' Gets a list of report point name for a given command
	''' </summary>
	''' <param name="commandId"></param>
	''' <returns></returns>
	Friend Function GetReportPointsName(ByVal commandId As String) As KeyValueList
		' Lists the id and name of the report points that a command can refer to, as points of
		' commands that run before it. Points of the command itself are not included.
		Dim commandInfoList As ArrayList, sectionCommands As ArrayList
		Dim commandInfo As CommandInformation = Nothing
		Dim currentCommandInfo As CommandInformation = Nothing
		Dim auxCommandInfo As CommandInformation = Nothing
		Dim seqIndex As Integer, currentIndex As Integer, auxIndex As Integer
		Dim pointIndex As Integer
		Dim inSection As Boolean
		Dim rpKeyValueList As New KeyValueList

		' Store the commandId informaiton from cycle into
		' an arraylist
		commandInfoList = _cycleRef.GetListOfCommandInformation()
		' Returns Nothing only when the cycle gives no command list. Otherwise the result can
		' be empty.
		If commandInfoList Is Nothing Then
			Return Nothing
		End If

		seqIndex = 0
		currentIndex = -1
		' Stops on reaching the command, or once it has been located inside a condition
		' section.
		While seqIndex < commandInfoList.Count
			commandInfo = CType(commandInfoList(seqIndex), CommandInformation)

			' Exit from the loop if the what we are looking for has been reached
			If String.Compare(commandId, commandInfo.CommandId) = 0 _
			Or currentIndex >= 0 _
			Then
				Exit While
			End If

			' If we found a condition command, start at this presicife place
			If TypeOf (_cycleRef.GetCommand(commandInfo.CommandId)) Is ConditionCommand Then
				' Collects the commands nested under this condition command, then moves
				' seqIndex to the end of that section so they are not visited again as
				' top-level commands.
				sectionCommands = New ArrayList

				' Save the section
				auxIndex = seqIndex + 1
				inSection = True
				While auxIndex < commandInfoList.Count And inSection
					auxCommandInfo = CType(commandInfoList(auxIndex), CommandInformation)

					' A depth of 0 marks the next top-level command and ends the section.
					If auxCommandInfo.Depth = 0 Then
						inSection = False
					Else
						' Avoid save elements from another cycle
						If Not _cycleRef.GetCommand(auxCommandInfo.CommandId) Is Nothing Then
							' Commands that GetCommand cannot resolve in this cycle are left
							' out of the section.
							sectionCommands.Add(auxCommandInfo)
						End If
						auxIndex += 1
					End If
				End While
				' Point sequence index to the end of the condition command section
				seqIndex = auxIndex - 1

				' Look for commandId position within the command section
				currentIndex = -1
				' currentIndex is -1 when the command is not in this section. In that case no
				' points are added from the section.
				For auxIndex = 0 To (sectionCommands.Count - 1)
					auxCommandInfo = CType(sectionCommands.Item(auxIndex), CommandInformation)
					If String.Compare(commandId, auxCommandInfo.CommandId) = 0 Then
						currentIndex = auxIndex
						Exit For
					End If
				Next

				' Check if the command was found within the section
				If currentIndex > -1 Then
					' We should look only for previous commands
					Dim precedingCommands As New ArrayList

					' Walks backwards from the command. It keeps earlier commands in the same
					' depth and subset, and commands at a shallower depth that enclose it.
					' Same-depth commands in another subset belong to a sibling branch and are
					' skipped.
					auxIndex = currentIndex - 1
					While auxIndex >= 0
						currentCommandInfo = CType(sectionCommands.Item(auxIndex), CommandInformation)

						If currentCommandInfo.Depth = auxCommandInfo.Depth _
						  And String.Compare(currentCommandInfo.SubSet, auxCommandInfo.SubSet) = 0 Then
							' add current and change auxCommandInfo
							precedingCommands.Add(currentCommandInfo)
							auxCommandInfo = currentCommandInfo
						ElseIf currentCommandInfo.Depth = auxCommandInfo.Depth _
							  And String.Compare(currentCommandInfo.SubSet, auxCommandInfo.SubSet) <> 0 Then
							' do nothing
						ElseIf currentCommandInfo.Depth <= auxCommandInfo.Depth Then
							' add current and change auxCommandInfo
							precedingCommands.Add(currentCommandInfo)
							auxCommandInfo = currentCommandInfo
						End If

						auxIndex -= 1
					End While

					' Pick all report points for previous commands
					auxIndex = precedingCommands.Count - 1
					' precedingCommands was filled backwards, so it is read from the end to add
					' points in run order.
					While auxIndex >= 0
						auxCommandInfo = CType(precedingCommands.Item(auxIndex), CommandInformation)
						Dim pointsOfCommand As ArrayList = GetReportPointForCommand(auxCommandInfo.CommandId)
						If Not pointsOfCommand Is Nothing Then
							For pointIndex = 0 To pointsOfCommand.Count - 1
								rpKeyValueList.Add(CType(pointsOfCommand.Item(pointIndex), ReportPoint).id, CType(pointsOfCommand.Item(pointIndex), ReportPoint).name)
							Next
						End If

						auxIndex -= 1
					End While
				End If
			Else
				' Outside condition sections, only top-level commands contribute points.
				If commandInfo.Depth = 0 Then
					Dim pointsOfCommand As ArrayList = GetReportPointForCommand(commandInfo.CommandId)
					If Not pointsOfCommand Is Nothing Then
						For pointIndex = 0 To pointsOfCommand.Count - 1
							rpKeyValueList.Add(CType(pointsOfCommand.Item(pointIndex), ReportPoint).id, CType(pointsOfCommand.Item(pointIndex), ReportPoint).name)
						Next
					End If
				End If

			End If

			seqIndex += 1
		End While

		Return rpKeyValueList
	End Function

	''' <summary>
	''' Indicates if a report point name is already used.
	''' </summary>
	''' <param name="reportPointName"></param>
	''' <returns></returns>
	Friend Function NameExists(ByVal reportPointName As String) As Boolean
		' Exact, case-sensitive match. The overload below ignores case.
		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			If String.Compare(CType(_reportPointsCollection.Item(i).Value, ReportPoint).name, reportPointName) = 0 Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Indicates if a report point name is already used. This method is used
	''' while updating report points
	''' </summary>
	''' <param name="reportPointName"></param>
	''' <param name="reportPointId"></param>
	''' <returns></returns>
	Friend Function NameExists(ByVal reportPointName As String, ByVal reportPointId As String) As Boolean
		Dim rPoint As ReportPoint

		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			rPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If Not String.Compare(rPoint.id, reportPointId) = 0 Then
				' Ignores case and skips the point with the given id, so a point never
				' conflicts with itself.
				If String.Compare(rPoint.name, reportPointName, True) = 0 Then
					Return True
				End If
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Verify the content of al report point items, including name
	''' uniqueness
	''' </summary>
	''' <param name="message"></param>
	''' <returns></returns>
	Friend Function Verify(ByRef message As Text.StringBuilder) As Boolean
		Dim rPoint As ReportPoint
		Dim cmd As BaseCommand
		Dim stringParams As String() = Nothing
		Dim nonUniqueNames As New ArrayList
		Dim result As Boolean = True

		If reportPointType = ReportPointModel.NoReportPoints Then
			Return result
		End If

		' Every point is checked and all messages are appended, so one call reports every
		' problem. The rules must match VerifyReportPoint.
		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			rPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)

			If rPoint.name Is Nothing Then
				result = False
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidName", stringParams) & System.Environment.NewLine)
			Else
				If Me.VerifyReportPointName(rPoint.name) = False Then
					result = False
					message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidName") & System.Environment.NewLine)
				End If
				If Me.NameExists(rPoint.name, rPoint.id) _
					AndAlso Not nonUniqueNames.Contains(rPoint.name.ToUpper) Then
					' Stored in upper case so a name shared by several points is reported only
					' once.
					nonUniqueNames.Add(rPoint.name.ToUpper)
					result = False
					stringParams = New String(0) {rPoint.name}
					message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidUniqeName", stringParams) + System.Environment.NewLine)
				End If
			End If

			If rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.before Then
				' Before times must be between 0 and 90000. After times only need to be 0 or
				' more.
				If rPoint.time < 0 Or rPoint.time > 90000 Then
					result = False
					stringParams = New String(0) {rPoint.name}
					message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidBeforeTime", stringParams) + System.Environment.NewLine)
				End If
			ElseIf rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.after Then
				If rPoint.time < 0 Then
					result = False
					stringParams = New String(0) {rPoint.name}
					message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidAfterTime", stringParams) + System.Environment.NewLine)
				End If
			ElseIf rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.undefined Then
				result = False
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "undefinedBeforeAfter", stringParams) + System.Environment.NewLine)
			End If

			If rPoint.startEnd = ReportPoint.TypeStartEnd.undefined Then
				result = False
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "undefinedStartEnd", stringParams) + System.Environment.NewLine)
			End If

			'Verify Command exists and related commandSubSet exists again
			cmd = _cycleRef.GetCommand(rPoint.commandId)
			If cmd Is Nothing Then
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidReferencedCommand", stringParams) + System.Environment.NewLine)
				result = False
			ElseIf cmd.GetRefereableParts.IndexOf(rPoint.commandId + ":" + rPoint.commandSubSet) < 0 Then
				' The command must list the reference formed as commandId, a colon, then
				' commandSubSet among its referable parts.
				result = False
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidReferencedCommand", stringParams) + System.Environment.NewLine)
			End If

			' The window must be between 0 and 32400.
			If rPoint.windowSet < 0 Or rPoint.windowSet > 32400 Then
				result = False
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "invalidWindow", stringParams) + System.Environment.NewLine)
			End If
			If rPoint.baseline = ReportPoint.TypeBaseLine.undefined Then
				result = False
				stringParams = New String(0) {rPoint.name}
				message.Append(MessageManager.Instance.GetMessageText("reportPointsVerificationMessages", "undefinedBaseline", stringParams) + System.Environment.NewLine)
			End If

		Next

		Return result
	End Function

	''' <summary>
	''' Verify if a given report point is valid. This method does not check name uniqueness
	''' </summary>
	''' <param name="reportPointId"></param>
	''' <returns></returns>
	Friend Function VerifyReportPoint(ByVal reportPointId As String) As Boolean
		' The id must exist in the list, because rPoint is used without a Nothing check.
		Dim rPoint As ReportPoint = CType(_reportPointsCollection.ItemValue(reportPointId), ReportPoint)
		Dim cmd As BaseCommand

		If rPoint.name Is Nothing Then
			Return False
		End If

		If Me.VerifyReportPointName(rPoint.name) = False Then
			Return False
		End If
		' Although this is not stated above, a point whose name matches another point's name,
		' ignoring case, fails here.
		If Me.NameExists(rPoint.name, rPoint.id) Then
			Return False
		End If

		If rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.before Then
			If rPoint.time < 0 Or rPoint.time > 90000 Then
				Return False
			End If
		ElseIf rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.after Then
			If rPoint.time < 0 Then
				Return False
			End If
		ElseIf rPoint.beforeAfter = ReportPoint.TypeBeforeAfter.undefined Then
			Return False
		End If

		If rPoint.startEnd = ReportPoint.TypeStartEnd.undefined Then
			Return False
		End If

		' Verify Command exists and related commandSubSet exists again
		cmd = _cycleRef.GetCommand(rPoint.commandId)
		If cmd Is Nothing Then
			Return False
		ElseIf cmd.GetRefereableParts().IndexOf(rPoint.commandId + ":" + rPoint.commandSubSet) < 0 Then
			Return False
		End If

		If rPoint.windowSet < 0 Or rPoint.windowSet > 32400 Then
			Return False
		End If
		If rPoint.baseline = ReportPoint.TypeBaseLine.undefined Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Save current report points information
	''' within xmldocument
	''' </summary>
	''' <param name="method">Xml document to be saved</param>
	''' <param name="node">Node where current object will be saved</param>
	Friend Sub Save(ByVal method As Xml.XmlDocument, ByVal node As Xml.XmlNode)
		' The id generator state is written before the points. Load reads it from the same
		' reportPoints element.
		Dim cycleRootNode As Xml.XmlElement = method.CreateElement(_REPORT_POINTS_SECTION_NAME)
		node.AppendChild(cycleRootNode)
		Dim rootNode As Xml.XmlNode = cycleRootNode

		' save command Id
		_idGenerator.Save(method, rootNode)

		' Points are written in run order, but Load recomputes the order from the cycle
		' anyway.
		For i As Integer = 0 To (_reportPointsCollection.Count - 1)
			CType(_reportPointsCollection.Item(i).Value, ReportPoint).Save(method, rootNode)
		Next

	End Sub

	Friend Sub Load(ByVal node As Xml.XmlNode, ByVal version As String)
		Dim nList As Xml.XmlNode = node.SelectSingleNode(_REPORT_POINTS_SECTION_NAME)
		Dim rp As ReportPoint
		Dim pt As Xml.XmlNode

		' Restored before the points are added so that later Add calls do not reuse saved ids.
		_idGenerator.Load(nList, version)

		For Each pt In nList
			If pt.Name.Equals(_REPORT_POINT_SECTION_NAME) Then
				rp = New ReportPoint()
				rp.Load(pt, version)
				' Points are added to whatever the list already holds. A point rejected for a
				' duplicate name is dropped without a log or an error.
				Me.AddDuringLoad(rp)
			End If
		Next

	End Sub

	''' <summary>
	''' Gets the report point name for a given Id or null if it does not exist;
	''' </summary>
	''' <param name="reportPointId"></param>
	''' <returns></returns>
	Friend Function GetReportPointName(ByVal reportPointId As String) As String
		Dim rp As ReportPoint = GetReportPoint(reportPointId)
		' Nothing is also returned for an existing point that has no name.
		If rp Is Nothing Then
			Return Nothing
		Else
			Return rp.name
		End If
	End Function

	''' <summary>
	''' Gets a value that indicates if a given reportPoint is a baseline one
	''' </summary>
	''' <returns>
	''' True if it is a baseline report point
	''' </returns>
	Friend Function IsReportPointBaseline(ByVal reportPointId As String) As Boolean

		' The id must exist, because the value is used without a Nothing check.
		If CType(_reportPointsCollection.ItemValue(reportPointId), ReportPoint).baseline = _
				ReportPoint.TypeBaseLine.yes Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Allows to reset array and all members of the class
	''' </summary>
	Friend Sub Reset()
		' After Reset, every member except RemoveAllReportPoints and reportPointType fails
		' until a new instance is created.
		_reportPointsCollection = Nothing
		_cycleRef = Nothing
		_idGenerator = Nothing
	End Sub

#End Region

#Region "Private Methods"

	''' <summary>
	''' Verify name report point name extracted from AR485
	'''Moreover, is also verified that the user do not use any special character.
	''' </summary>
	''' <param name="reportPointName"></param>
	''' <returns></returns>
	Friend Shared Function VerifyReportPointName(ByVal reportPointName As String) As Boolean
		Dim result As Boolean = True

		' The name must be 1 to 20 characters from the listed set, which includes the space.
		' Callers check for Nothing first, because Regex.IsMatch does not accept a Nothing
		' input.
		If Not Regex.IsMatch(reportPointName, "^[0-9a-zA-ZåäöÅÄÖ#°µßÜüÉé%/()=\+\-_\.,\*@ ]{1,20}$") Then
			result = False
		Else
			result = True
		End If

		Return result
	End Function

	''' <summary>
	''' Common logic to add a report point.
	''' </summary>
	''' <param name="rptItem"></param>
	''' <returns></returns>
	Private Function AddPRT(ByVal rptItem As ReportPoint) As Boolean
		Dim currentReportPoint As ReportPoint = Nothing

		' The last point is compared first, because most points are added in run order and can
		' simply be appended.
		If Not _reportPointsCollection.Count = 0 Then
			currentReportPoint = CType(_reportPointsCollection.Item(_reportPointsCollection.Count - 1).Value, ReportPoint)
		End If

		' Never returns False. Every failure throws a CollectionException instead.
		If _reportPointsCollection.Count = 0 OrElse Not IsReportPointBefore(rptItem, currentReportPoint) Then
			If _reportPointsCollection.Add(rptItem.id, rptItem) = -1 Then
				_log.Error("Add (1): It is not possible to add the report point.")
				Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to add current item")
			End If
			Return True
		End If

		' Scans backwards and inserts right after the last point that the new one does not
		' precede. This keeps points with equal keys in the order they were added.
		For i As Integer = _reportPointsCollection.Count - 2 To 0 Step -1
			currentReportPoint = CType(_reportPointsCollection.Item(i).Value, ReportPoint)
			If Not IsReportPointBefore(rptItem, currentReportPoint) Then
				If _reportPointsCollection.Insert(_reportPointsCollection.IndexOf(currentReportPoint.id) + 1, rptItem.id, rptItem) Then
					Return True
				Else
					_log.Error("Add (2): It is not possible to add the report point.")
					Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to add current item")
				End If
			End If
		Next

		' The point precedes every existing point, so it becomes the first one.
		If _reportPointsCollection.Insert(0, rptItem.id, rptItem) Then
			Return True
		Else
			_log.Error("Add (3): It is not possible to add the report point.")
			Throw New CollectionException(CollectionExceptionType.insertFailed, "It is not possible to add current item")
		End If

	End Function

#End Region

#Region "Properties"
	Friend ReadOnly Property reportPointType() As ReportPointModel
		Get
			Return _reportPointType
		End Get
	End Property
#End Region
End Class
