' Keeps one result file's data in memory (cycles with their windows, environment variables, app
' data streams, file information, method and audit trail) and moves it between memory and disk
' through Bdata2 storage calls. OpenResultFile first gets a TransactedFileWriter, or falls back to
' a read-only TransactedFileReader snapshot, then reads the temp copy into freshly created
' collections. SaveResultFile and SaveResultFileAs rewrite the whole file through
' InternalSaveResultFile, while SaveDuringRun and SaveAfterRun reopen the stored file and rewrite
' only part of it. Every write runs inside a writer transaction that is committed only after
' dStgFileSave succeeds. The manager and each cycle carry dirty flags that decide what is written,
' and events report progress, ask questions of the user and announce each finished save.
Imports System.Collections.Specialized
Imports System.Xml
Imports System.IO
Imports System.Text
Imports Solrato.Utilities
Imports Solrato.XmlManagement
Imports Solrato.IO
Imports Solrato.Utilities.FrameworkExceptions
Imports Solrato.Data.DataManagementBase
Imports System.Runtime.InteropServices
Imports System.Windows.Forms


''' <summary>
''' The collections this class works on (_cycles, _environmentVariables, _appDataStreams,
''' _resultFileInformation, _method) are replaced wholesale by OpenResultFile and set to Nothing by
''' CloseFile. References taken from the properties before either call therefore point at objects
''' the manager no longer holds.
''' </summary>
Public Class DataManager
	Inherits DataManagerBase

#Region "Events"
	''' <summary>
	''' The data events from here down to NewKeyword are raised only through the Friend On* methods
	''' below, so other types in the assembly can fire them with this manager as sender.
	''' </summary>
	Public Event NewCycle(ByVal sender As Object, ByVal e As NewCycleEventArgs)
	Public Event NewWindow(ByVal sender As Object, ByVal e As NewWindowEventArgs)
	''' <summary>
	''' Raised by OnSetSensorgramCaption and shares its argument type with NewWindow.
	''' </summary>
	Public Event NewSetSensorgramCaption(ByVal sender As Object, ByVal e As NewWindowEventArgs)
	Public Event NewCurve(ByVal sender As Object, ByVal e As NewCurveEventArgs)
	Public Event NewMethodScale(ByVal sender As Object, ByVal e As NewMethodScaleEventArgs)
	Public Event NewCurveData(ByVal sender As Object, ByVal e As NewCurveEventArgs)
	Public Event NewReportPoint(ByVal sender As Object, ByVal e As NewReportPointEventArgs)
	Public Event NewAreaPoint(ByVal sender As Object, ByVal e As NewAreaPointEventArgs)
	''' <summary>
	''' Raised by OnNewCycleEvent; the event name differs from the raiser's name.
	''' </summary>
	Public Event NewEvent(ByVal sender As Object, ByVal e As NewCycleEventEventArgs)
	Public Event NewKeyword(ByVal sender As Object, ByVal e As NewKeywordEventArgs)
	''' <summary>
	''' Raised per cycle while opening and saving, and once with 100 and FileProgressType.Finished
	''' at the end of an open (even a failed one) and of a successful full save.
	''' </summary>
	Public Event FileProgress(ByVal sender As Object, ByVal e As FileProgressEventArgs)
	''' <summary>
	''' OpenResultFile raises this to ask whether to fall back to a read-only snapshot; any
	''' ReturnValue other than DialogResult.Yes aborts the open.
	''' </summary>
	Public Event DisplayMessage(ByVal sender As Object, ByVal e As DisplayMessageEventArgs)
	''' <summary>
	''' A handler that sets Cancel stops SaveResultFile or SaveResultFileAs before anything is
	''' written, and no Saved event follows.
	''' </summary>
	Public Event AskForAuditTrailChanges(ByVal sender As Object, ByVal e As AskForAuditTrailEventArgs)
	''' <summary>
	''' The SavedEventArgs carry the kind of save and whether it was a Save As.
	''' </summary>
	Public Event Saved(ByVal sender As Object, ByVal e As SavedEventArgs)
#End Region

	''' <summary>
	''' Set True by OpenResultFile and by a final SaveAfterRun, and cleared by AppendNewRun.
	''' InternalSaveResultFile calls UpdateSettings on the audit trail only while it is True.
	''' </summary>
	Private _finalSaveHasBeenPerformed As Boolean = False
	Private _auditTrail As AuditTrail = New AuditTrail
	Private _applicationName As String
	Private _applicationVersion As String
	''' <summary>
	''' Once created, the writer takes precedence over the reader in FileName, GetWriteAccess and
	''' InternalSaveResultFile. A writer is required for every save.
	''' </summary>
	Private _transactionWriter As TransactedFileWriter
	''' <summary>
	''' Holds a read-only snapshot when no writer could be obtained. GetWriteAccess and
	''' InternalSaveResultFile replace it with a writer on its SourceFile.
	''' </summary>
	Private _transactionReader As TransactedFileReader
	''' <summary>
	''' OpenResultFile clears this flag and _allowSave first, so an open that fails partway leaves
	''' the manager read-only. When both flags are False, OpenedAsReadOnly is True.
	''' </summary>
	Private _allowSaveAs As Boolean = True
	Private _allowSave As Boolean = True
	''' <summary>
	''' Manager-level flag only. Cycles carry their own Dirty flags, and IsDirty combines both.
	''' </summary>
	Protected _isDirty As Boolean
	Private _dataReader As DataReader
	Private _dataModifier As DataModifier

	''' <summary>
	''' Binds the ANSI Win32 GetShortPathName. VBByRefStr lets a VB string serve as the output
	''' buffer, and the return value is the number of characters written, or 0 on failure. It is
	''' used only by ExeFileName.
	''' </summary>
	<DllImport("kernel32", EntryPoint:="GetShortPathNameA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
	Private Shared Function APIGetShortPathName( _
		<MarshalAs(UnmanagedType.VBByRefStr)> ByRef longPath As String, _
		<MarshalAs(UnmanagedType.VBByRefStr)> ByRef shortPath As String, _
		ByVal bufferLength As Integer) As Integer
	End Function

#Region "Constructor"
	''' <summary>
	''' Builds empty collections so a new document can be filled and saved without first opening a
	''' file. The reader and modifier are bound to this instance once and are returned unchanged by
	''' the getters below.
	''' </summary>
	Public Sub New(ByVal applicationName As String, ByVal applicationVersion As String)
		_dataReader = New DataReader(Me)
		_dataModifier = New DataModifier(Me)
		_applicationName = applicationName
		_applicationVersion = applicationVersion
		' Initialize all collections
		_cycles = New CycleItemCollection
		_environmentVariables = New EnvironmentVariableItemCollection
		_appDataStreams = New AppDataStreamItemCollection
		_resultFileInformation = New ResultFileInformation
		_method = New Method
	End Sub
#End Region

#Region " Data Reader/Modifier "
	Public Function GetDataReader() As DataReader
		Return _dataReader
	End Function

	Public Function GetDataModifier() As DataModifier
		Return _dataModifier
	End Function
#End Region

#Region "Audit trail"

	Public Sub ActivateAuditTrail()
		_auditTrail.ActivateAuditTrail()
	End Sub

	Public Sub DeactivateAuditTrail()
		_auditTrail.DeactivateAuditTrail()
	End Sub

	''' <summary>
	''' Only clears the final-save flag, so later full saves stop calling UpdateSettings on the
	''' audit trail until the next final SaveAfterRun or OpenResultFile.
	''' </summary>
	Public Sub AppendNewRun()
		_finalSaveHasBeenPerformed = False
	End Sub

#End Region

#Region "Events support"

	''' <summary>
	''' Friend raisers used so code outside this class can fire the public events with this manager
	''' as sender.
	''' </summary>
	Friend Sub OnNewCycle(ByVal args As NewCycleEventArgs)
		RaiseEvent NewCycle(Me, args)
	End Sub

	Friend Sub OnNewCycleEvent(ByVal args As NewCycleEventEventArgs)
		RaiseEvent NewEvent(Me, args)
	End Sub

	Friend Sub OnNewWindow(ByVal args As NewWindowEventArgs)
		RaiseEvent NewWindow(Me, args)
	End Sub

	Friend Sub OnNewCurve(ByVal args As NewCurveEventArgs)
		RaiseEvent NewCurve(Me, args)
	End Sub

	Friend Sub OnNewCurveData(ByVal args As NewCurveEventArgs)
		RaiseEvent NewCurveData(Me, args)
	End Sub

	Friend Sub OnNewKeyword(ByVal args As NewKeywordEventArgs)
		RaiseEvent NewKeyword(Me, args)
	End Sub

	Friend Sub OnNewMethodScale(ByVal args As NewMethodScaleEventArgs)
		RaiseEvent NewMethodScale(Me, args)
	End Sub

	Friend Sub OnSetSensorgramCaption(ByVal args As NewWindowEventArgs)
		RaiseEvent NewSetSensorgramCaption(Me, args)
	End Sub

	Friend Sub OnNewAreaPoint(ByVal args As NewAreaPointEventArgs)
		RaiseEvent NewAreaPoint(Me, args)
	End Sub
	Friend Sub OnNewReportPoint(ByVal args As NewReportPointEventArgs)
		RaiseEvent NewReportPoint(Me, args)
	End Sub
#End Region

#Region "Public properties"

#Region "properties"
	''' <summary>
	''' Prefers the writer's destination, then the reader's source. Returns an empty string when
	''' neither is held, for example on a new document or after CloseFile.
	''' </summary>
	Public ReadOnly Property FileName() As String
		Get
			If Not _transactionWriter Is Nothing Then
				Return _transactionWriter.DestinationFile
			ElseIf Not _transactionReader Is Nothing Then
				Return _transactionReader.SourceFile
			End If
			Return ""
		End Get
	End Property

	''' <summary>
	''' True only when both flags are False. After the IOException fallback in OpenResultFile both
	''' are False, giving True. After the UnauthorizedAccess fallback, Save As stays allowed, giving
	''' False.
	''' </summary>
	Public ReadOnly Property OpenedAsReadOnly() As Boolean
		Get
			Return Not (_allowSaveAs Or _allowSave)
		End Get
	End Property

	Public ReadOnly Property AllowSaveAs() As Boolean
		Get
			Return _allowSaveAs
		End Get
	End Property

	Public ReadOnly Property AllowSave() As Boolean
		Get
			Return _allowSave
		End Get
	End Property

	Public ReadOnly Property FinalSaveHasBeenPerformed() As Boolean
		Get
			Return _finalSaveHasBeenPerformed
		End Get
	End Property

#End Region

#End Region

#Region "Properties"
	Public ReadOnly Property EnvironmentVariables() As EnvironmentVariableItemCollection
		Get
			Return _environmentVariables
		End Get
	End Property

	Public ReadOnly Property Cycles() As CycleItemCollection
		Get
			Return _cycles
		End Get
	End Property

	Public ReadOnly Property AppDataStreams() As AppDataStreamItemCollection
		Get
			Return _appDataStreams
		End Get
	End Property

	Public ReadOnly Property FileTags() As FileTagItemCollection
		Get
			Return _resultFileInformation.FileTags
		End Get
	End Property

	Public ReadOnly Property ResultFileInformation() As ResultFileInformation
		Get
			Return _resultFileInformation
		End Get
	End Property

	Public ReadOnly Property Method() As Method
		Get
			Return _method
		End Get
	End Property

	Public ReadOnly Property AuditTrail() As AuditTrail
		Get
			Return _auditTrail
		End Get
	End Property

	''' <summary>
	''' Tests only for the presence of the published-run key; its value is not examined.
	''' </summary>
	Public ReadOnly Property IsPublishedRun() As Boolean
		Get
			Return _environmentVariables.ContainsKey(EnvironmentVariableKeys.PublishedRunFileName)
		End Get
	End Property
#End Region

	Public Sub MakeDirty()
		_isDirty = True
	End Sub

	''' <summary>
	''' Cycles are keyed by the number's text, so MakeDirty(3) marks the cycle stored under "3".
	''' </summary>
	Public Sub MakeDirty(ByVal cycleNumber As Integer)
		_isDirty = True
		Cycles(cycleNumber.ToString).Dirty = True
	End Sub

	Public Sub MakeDirty(ByVal cycleName As String)
		_isDirty = True
		Cycles(cycleName).Dirty = True
	End Sub

	''' <summary>
	''' Builds an export name next to the open file and never picks an existing one. For an open
	''' file C:\r\run.blr, run.xml is tried first, then run_1.xml, run_2.xml and so on, with ID
	''' counting up from 1. The name actually written is returned.
	''' </summary>
	Public Function ExportData(ByVal filePropertiesSection As XmlSection) As String
		Dim FileRoot As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Me.FileName), System.IO.Path.GetFileNameWithoutExtension(Me.FileName))
		Dim ID As Integer = 1
		Dim FileName As String

		FileName = FileRoot + ".xml"
		Do While System.IO.File.Exists(FileName)
			FileName = FileRoot + "_" + ID.ToString + ".xml"
			ID += 1
		Loop

		ExportData(FileName, filePropertiesSection)
		Return FileName
	End Function

	' Used for automated data export
	Public Sub ExportData(ByVal fileName As String, ByVal filePropertiesSection As XmlSection)
		' The overload with Nothing for both lists exports every keyword under its own name.
		ExportData(fileName, filePropertiesSection, Nothing, Nothing)
	End Sub

	' Used for manual data export
	Public Sub ExportData(ByVal fileName As String, ByVal filePropertiesSection As XmlSection, ByVal excludeKeywordList As StringCollection, ByVal renameKeywordList As StringDictionary)
		' Create and populate root section
		Dim LIMSInformationSec As New XmlSection("<LIMSInformation></LIMSInformation>")
		' Children are added in a fixed order: the caller's properties section, then the audit
		' trail (only when it is activated), then the report point table.
		LIMSInformationSec.AddChildSection(filePropertiesSection)
		If _auditTrail.Activated Then
			LIMSInformationSec.AddChildSection(_auditTrail.Export())
		End If
		LIMSInformationSec.AddChildSection(CreateReportPointTableForExport(excludeKeywordList, renameKeywordList))

		' Create a xml document and add the data
		Dim xmlDoc As New XmlDocument
		' The section text is parsed into an XmlDocument before saving, so malformed XML from
		' ToXml fails here before any file is touched. XmlDocument.Save overwrites an existing
		' file at fileName.
		xmlDoc.LoadXml(LIMSInformationSec.ToXml(True))

		' Save the data
		xmlDoc.Save(fileName)
	End Sub

	Private Function CreateReportPointTableForExport(ByVal excludeList As StringCollection, ByVal renameList As StringDictionary) As XmlSection
		' The same exclude and rename lists shape both the column names and the data text. An
		' empty row list means the table gets no Row attributes.
		Return New XmlSection(Table2XML("ReportPointTable", GetReportPointTableColumns(excludeList, renameList), New StringCollection, GetReportPointTable(excludeList, renameList, Nothing).ToString))
	End Function

	''' <summary>
	''' Writes column and row headers as numbered attributes starting at 1, so columns
	''' {"Cycle","Value"} become Column1="Cycle" and Column2="Value". A Nothing list adds none, and
	''' the data goes into a single string child named Data.
	''' </summary>
	Private Function Table2XML(ByVal name As String, ByVal columns As StringCollection, ByVal rows As StringCollection, ByVal data As String) As XmlElement
		Dim ColumnText, RowText As String
		Dim ColumnCtr As Integer = 0
		Dim RowCtr As Integer = 0

		Dim TableSec As New XmlSection("<Table></Table>")

		TableSec.AddAttribute("Name", name)

		If Not columns Is Nothing Then
			For Each ColumnText In columns
				ColumnCtr += 1
				TableSec.AddChildNode("Column" & ColumnCtr, ColumnText, XmlSectionValueNodeType.Attribute)
			Next
		End If

		If Not rows Is Nothing Then
			For Each RowText In rows
				RowCtr += 1
				TableSec.AddChildNode("Row" & RowCtr, RowText, XmlSectionValueNodeType.Attribute)
			Next
		End If

		TableSec.AddChildNode("Data", data, XmlSectionValueNodeType.String)

		Return TableSec.Root
	End Function

	Friend Sub SetMethod(ByVal newMethod As Method)

		_method = newMethod
		' Goes through the IsDirty setter; a True value sets only the manager flag and leaves
		' cycle flags alone.
		IsDirty = True
	End Sub

	Public Property IsDirty() As Boolean
		Get
			' The getter is True if the manager flag or any single cycle is dirty. It walks
			' _cycles, so it needs the collections that CloseFile sets to Nothing.
			If _isDirty Then Return True

			Dim Cycle As CycleItem
			For Each Cycle In _cycles
				If Cycle.Dirty Then
					Return True
				End If
			Next
			Return False
		End Get
		Set(ByVal Value As Boolean)
			' Setting True touches only the manager flag. Setting False also clears every cycle's
			' flag, which is how the open and the save methods mark everything as unchanged.
			_isDirty = Value

			If Not Value Then
				Dim Cycle As CycleItem
				'Reset the cycles' dirty flag
				For Each Cycle In _cycles
					Cycle.Dirty = False
				Next
			End If
		End Set
	End Property

#Region "File I/O"

	''' <summary>
	''' Claims the file in a first stage and then reads the temp copy through the BDE in a second
	''' stage. If reading fails, the handle, writer and reader are all released and the exception
	''' rethrown, leaving the manager with no file and freshly created, partly filled collections.
	''' </summary>
	Public Sub OpenResultFile(ByVal fileName As String)
		Dim CycleItem As CycleItem
		Dim CycleNumber As Integer
		Dim CompatibilityClass As String
		Dim CompatibilityVersion As Integer
		Dim FileGuids As New Hashtable
		_allowSaveAs = False
		_allowSave = False
		' An opened file counts as finally saved, so full saves keep the audit trail settings
		' updated.
		_finalSaveHasBeenPerformed = True
		Dim CycleNumberFromFile, ResultFile, DescriptorFromFile As Integer

		Try
			' A write-access writer is tried first. Only on success do both save flags become
			' True.
			_transactionWriter = New TransactedFileWriter(fileName, TransactedFileWriterModes.WriteAccess)
			_allowSaveAs = True
			_allowSave = True
		Catch ex As TransactedFileException
			Try
				Dim FileEventArgs As New DisplayMessageEventArgs("The file is being created by another instance of the software." + vbLf + "Do you want to open a read-only snapshot of the file?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
				RaiseEvent DisplayMessage(Me, FileEventArgs)
				If FileEventArgs.ReturnValue <> DialogResult.Yes Then
					Throw New ControlDataManagementException(ControlDataManagementExceptionType.FileOpenAbortedByUser)
				End If
				_transactionReader = New TransactedFileReader(fileName)
			Catch AbortEx As ControlDataManagementException
				Throw
			Catch FileEx As Exception
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			End Try
		Catch ex2 As UnauthorizedAccessException
			Try
				_transactionReader = New TransactedFileReader(fileName)
				_allowSaveAs = True
			Catch FileEx As Exception
				Throw New FileIOException(FileIOExceptionType.UnauthorizedAccess)
			End Try
		Catch ex3 As DirectoryNotFoundException
			Throw New FileIOException(FileIOExceptionType.DirectoryNotFound)
		Catch ex4 As FileNotFoundException
			Throw New FileIOException(FileIOExceptionType.FileNotFound)
		Catch ex5 As IOException
			Dim FileEventArgs As New DisplayMessageEventArgs("The file is in use by another instance of the software." + vbLf + "Do you want to open a read-only snapshot of the file?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
			RaiseEvent DisplayMessage(Me, FileEventArgs)
			If FileEventArgs.ReturnValue <> DialogResult.Yes Then
				Throw New ControlDataManagementException(ControlDataManagementExceptionType.FileOpenAbortedByUser)
			End If
			Try
				_transactionReader = New TransactedFileReader(fileName)
			Catch FileEx As Exception
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			End Try
		Catch ex6 As Exception
			Throw New FileIOException(FileIOExceptionType.FileNotFound)
		End Try

		Dim Return_Value As Integer
		Try
			' Open result file into BDE
			If Not _transactionWriter Is Nothing Then
				' The BDE reads the transaction's temp copy, not the original path. ResultFile
				' starts at 0, and the catch block closes it only if it has become non-zero.
				Return_Value = Bdata2.dRFOpen(ResultFile, _transactionWriter.TempFileName, 1)
			Else
				Return_Value = Bdata2.dRFOpen(ResultFile, _transactionReader.TempFileName, 1)
			End If

			' Only 0 continues. Listed codes become specific FileIOException types; any other code
			' is carried as text in GenericBDEFailure so the caller still sees the raw number.
			Select Case (Return_Value)
				Case 0
				Case -46
					Throw New FileIOException(FileIOExceptionType.BadResultFileFormat)
				Case -45
					Throw New FileIOException(FileIOExceptionType.BadSolratoFileFormat)
				Case -42
					Throw New FileIOException(FileIOExceptionType.FileNotFound)
				Case -48
					Throw New FileIOException(FileIOExceptionType.UnauthorizedAccess)
				Case -73
					Throw New FileIOException(FileIOExceptionType.BadFileType)
				Case Else
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Return_Value.ToString).ToCharArray))
			End Select

			' Check for compatability
			CompatibilityClass = Space(100)
			' The class name goes into a 100-space buffer, and the call returns its length. A
			' result of 11 trims the buffer to "Result File". A negative result leaves the padded
			' buffer, which then fails the name comparison.
			Return_Value = Bdata2.dRFFileGetCompability(ResultFile, CompatibilityClass, CompatibilityClass.Length, CompatibilityVersion)
			If Return_Value >= 0 Then CompatibilityClass = CompatibilityClass.Substring(0, Return_Value)
			' Only "Result File" (any case) with a compatibility version no higher than 12 is accepted,
			' the same pair InternalSaveResultFile writes, so files from this code always
			' pass.
			If CompatibilityVersion > COMPATIBILITY_VERSION Or Not CompatibilityClass.ToUpper.Equals("Result File".ToUpper) Then
				' A higher compatibility version or a different class name rejects the file before
				' any data is loaded.
				Throw New FileIOException(FileIOExceptionType.BadFileType)
			End If

			' Read result file information data
			_resultFileInformation = New ResultFileInformation
			' Each section object is replaced before it is read, so the previous document's data
			' is gone even if a later step throws.
			ResultFileInformation.OpenResultFileInformation(ResultFile, fileName)

			' Read method data
			_method = New Method
			Method.Load(ResultFile)

			' Read environment variables
			Dim envData As String
			' Descriptor 9 is read into a 10240-character buffer, and the returned length trims
			' it. Lines are split on LF, the key runs up to the first "=", and the rest is the
			' value. For example, "Mode=a=b" gives key "Mode" and value "a=b". Empty lines are
			' skipped, and the saves below write the same key=value LF layout.
			envData = Space(10240)
			_environmentVariables = New EnvironmentVariableItemCollection
			Return_Value = Bdata2.dRFGetDesc(ResultFile, 9, envData, Len(envData))
			If Return_Value > 0 Then
				envData = Left(envData, Return_Value)
				Dim rows() As String = envData.Split(Chr(10))
				For Each envData In rows
					If envData.Length > 0 Then
						Dim key As String = envData.Split(Chr(61))(0)
						Dim value As String = envData.Substring(key.Length + 1)
						EnvironmentVariables.Add(New EnvironmentVariableItem(key, value))
					End If
				Next
			End If

			' Read AppDataStreams
			_appDataStreams = New AppDataStreamItemCollection
			' A non-zero result from loading the app data streams aborts the open.
			Return_Value = AppDataStreams.Open(ResultFile)
			If Return_Value <> 0 Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Return_Value.ToString.ToCharArray)))
			End If

			' Pick up audit trail data
			_auditTrail = New AuditTrail
			' The audit trail is restored from its app data stream when that stream exists.
			' Otherwise the file keeps a fresh, default AuditTrail.
			If _appDataStreams.ContainsKey(DataManagementBase.AppDataStreams.AuditTrail) Then
				Dim LSec As New XmlSection(_appDataStreams.Item(DataManagementBase.AppDataStreams.AuditTrail).StreamData)
				_auditTrail.LoadSettings(LSec)
			End If

			' Read cycle data
			_cycles = New CycleItemCollection
			' A result of -74 or a count of zero only shows a message box; the loop below then
			' runs no times and the open succeeds with no cycles. Any other non-zero result aborts
			' the open.
			Return_Value = Bdata2.dRFGetInfo(ResultFile, 7, CycleNumberFromFile)
			If Return_Value = -74 Or CycleNumberFromFile = 0 Then
				MsgBox("No sensorgram data available", MsgBoxStyle.Exclamation)
			ElseIf Return_Value <> 0 Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Return_Value.ToString).ToCharArray))
			End If

			Dim I As Integer
			For I = 0 To CycleNumberFromFile - 1
				' Both 81-character buffers are passed with their lengths and handed to WindowItem
				' as filled, without trimming here.
				Dim WindowName As String = Space(81)
				Dim WindowComment As String = Space(81)

				' Check here if cycle (unique parts) already exists in collection
				' Create new CycleItem if not
				' Loop all windows in result file and let CycleItem create the windows

				' Get window data
				Return_Value = Bdata2.dRFGetRun(ResultFile, I, CycleNumber, DescriptorFromFile, WindowName, WindowName.Length, WindowComment, WindowComment.Length)

				' Check if cycle already exists
				If _cycles.ContainsKey(CycleNumber.ToString) Then
					CycleItem = Cycles(CycleNumber.ToString)
				Else
					CycleItem = New CycleItem(Me, CycleNumber)

					Return_Value = CycleItem.OpenResultFile(ResultFile, CycleNumber, I, FileGuids)

					If Return_Value <> 0 Then
						Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Return_Value.ToString).ToCharArray))
					End If

					Cycles.Add(CycleItem)
				End If
				' Progress is reported before each window is read, so with 4 windows the values
				' are 0, 25, 50 and 75, and Finally reports 100.
				RaiseEvent FileProgress(Me, New FileProgressEventArgs(100 * I / CycleNumberFromFile, FileProgressType.FileOpen))
				Dim WindowItem As New WindowItem(CycleItem, DescriptorFromFile, WindowName, WindowComment)
				Return_Value = WindowItem.OpenResultFile(ResultFile, I, FileGuids)
				If Return_Value <> 0 Then
					' The window index is appended to the code, unlike the other GenericBDEFailure
					' messages.
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Return_Value.ToString & " when reading cycle " & I).ToCharArray))
				End If
				CycleItem.Windows.Add(WindowItem)
			Next

			' Clear dirty flags
			IsDirty = False

			' Only the BDE handle is closed on success. The writer or reader stays open and keeps
			' holding the file until a save or CloseFile.
			Return_Value = Bdata2.dRFClose(ResultFile)
		Catch ex As Exception
			If ResultFile <> 0 Then
				Bdata2.dRFClose(ResultFile)
			End If
			If Not _transactionWriter Is Nothing Then
				' Abort read transaction
				_transactionWriter.Close()
				_transactionWriter = Nothing
			End If

			If Not _transactionReader Is Nothing Then
				' Close stream
				_transactionReader.Close()
				_transactionReader = Nothing
			End If

			' Cleanup leaves no writer or reader, so FileName returns an empty string afterwards.
			Throw ex
		Finally
			' Runs on failure too, so listeners always receive a Finished notice.
			RaiseEvent FileProgress(Me, New FileProgressEventArgs(100, FileProgressType.Finished))
		End Try
	End Sub

	Public Sub SaveResultFile()
		' A cancelled confirmation returns quietly without saving or raising Saved. A read-only
		' file instead throws from InternalSaveResultFile.
		If Not ConfirmAuditTrailChanges() Then Return
		InternalSaveResultFile()
		RaiseEvent Saved(Me, New SavedEventArgs(TypeOfSave.Save, False))
	End Sub

	Public Sub SaveResultFileAs(ByVal fileName As String)
		' Only a file opened with neither writer nor Save As permission is refused here.
		If Not _allowSaveAs Then Throw New ControlDataManagementException(ControlDataManagementExceptionType.FileOpenedAsReadOnly_CantSave)
		If Not ConfirmAuditTrailChanges() Then Return

		Dim NewWriter As TransactedFileWriter
		' Get the new writer
		Try
			' With no writer, a new file is created. When the target resolves to the current
			' destination, compared case-insensitively (C:\Data\Run.blr matches c:\DATA\run.blr),
			' the existing writer is reused and cleared from the field so the close below skips
			' it. Any other target gets a new writer.
			If _transactionWriter Is Nothing Then
				NewWriter = New TransactedFileWriter(fileName, TransactedFileWriterModes.Create)
			ElseIf String.Compare(Path.GetFullPath(fileName), Path.GetFullPath(_transactionWriter.DestinationFile), True) = 0 Then
				NewWriter = _transactionWriter
				_transactionWriter = Nothing
			Else
				NewWriter = New TransactedFileWriter(fileName, TransactedFileWriterModes.Create)
			End If

			' The new writer is created before the old writer or reader is closed, so if creation
			' throws, the current file stays held.
			ResultFileInformation.SetFileName(fileName)
			_allowSave = True

			If Not _transactionWriter Is Nothing Then
				_transactionWriter.Close()
				_transactionWriter = Nothing
			End If

			If Not _transactionReader Is Nothing Then
				_transactionReader.Close()
				_transactionReader = Nothing
			End If

			_transactionWriter = NewWriter
		Catch ex As UnauthorizedAccessException
			Throw New FileIOException(FileIOExceptionType.UnauthorizedAccess)
		Catch ex2 As Exception
			Throw New FileIOException(FileIOExceptionType.FileLocked)
		End Try

		' Mark as "dirty" to force save
		IsDirty = True

		' Save data
		InternalSaveResultFile()
		' The True flag marks this as a Save As in the Saved event.
		RaiseEvent Saved(Me, New SavedEventArgs(TypeOfSave.Save, True))
	End Sub

	''' <summary>
	''' Before a save by the user, an activated audit trail with unsaved entries is offered for
	''' review through AskForAuditTrailChanges. False when a handler cancels the save.
	''' </summary>
	Private Function ConfirmAuditTrailChanges() As Boolean
		If Not _auditTrail.Activated OrElse _auditTrail.UnsavedAuditTrail.AuditTrailEntrys.Count = 0 Then Return True
		Dim args As New AskForAuditTrailEventArgs
		RaiseEvent AskForAuditTrailChanges(Me, args)
		Return Not args.Cancel
	End Function

	''' <summary>
	''' Reopens the stored file rather than creating a new one, and rewrites only file information,
	''' app data streams, dirty cycles and the last cycle; other stored sections stay as they were.
	''' No failure, including from GetWriteAccess, is rethrown: the catch aborts the transaction and
	''' sets _isDirty so a later save writes again.
	''' </summary>
	Public Sub SaveDuringRun()
		Dim Descriptor As Integer
		Dim LastSweepItem As CycleItem
		Dim ReturnValue As Integer
		Dim StorageID As Integer
		Try
			GetWriteAccess()

			' Start transaction
			_transactionWriter.BeginTransaction()

			' Create the storage
			StorageID = Bdata2.dStgFileOpen(_transactionWriter.TempFileName, 1, 1)

			' For an Integer, Nothing is 0, so these tests compare handles and return codes with
			' zero; a non-zero return code means failure.
			If StorageID = Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Bdata2.dGetLastErr).ToString.ToCharArray))
			End If

			' Set file information
			ReturnValue = ResultFileInformation.Save(StorageID)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Bdata2.dGetLastErr).ToString.ToCharArray))
			End If

			' Update Audit trail settings.
			If _auditTrail.Exists Then
				' Audit trail settings must be copied into their app data stream before
				' AppDataStreams.Save below, or they would not reach the file.
				GetDataModifier.SetAppDataStream(DataManagementBase.AppDataStreams.AuditTrail, _auditTrail.SaveSettings.ToString)
			End If

			' Save appdata stream items.
			ReturnValue = AppDataStreams.Save(StorageID)
			If ReturnValue <> 0 Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Get the last Sweep item (the current sweep)
			LastSweepItem = _cycles.Item(_cycles.Count - 1)

			For Each CycleItem As CycleItem In _cycles
				' Only save dirty cycles and the current cycle
				If CycleItem.Dirty OrElse CycleItem Is LastSweepItem Then
					Try
						' Each cycle is stored under "_Cycle " plus its name, so a cycle named "3"
						' goes to "_Cycle 3", the same name the full save uses.
						ReturnValue = Bdata2.dStgOpen(StorageID, "_Cycle " & CycleItem.Name, 3)
						If ReturnValue = Nothing Then
							Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
						End If
						Descriptor = ReturnValue
						ReturnValue = CycleItem.SaveResultFile(Descriptor)
						If ReturnValue <> Nothing Then
							Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
						End If
					Finally
						Bdata2.dStgClose(Descriptor)
					End Try
				End If
			Next

			' Save all data
			ReturnValue = Bdata2.dStgFileSave(StorageID, 0, "")
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Destroy result file object
			Bdata2.dStgFileClose(StorageID)
			StorageID = Nothing

			' Commit data
			_transactionWriter.EndTransaction(TransactionEndTypes.CommitTransaction)

			' Set dirty=false for cycle items
			For Each CycleItem As CycleItem In _cycles
				' Only cycle flags are cleared here; _isDirty keeps its value, so a manager marked
				' dirty by MakeDirty() still reports IsDirty afterwards.
				CycleItem.Dirty = False
			Next CycleItem

			'Update saved events
			RaiseEvent Saved(Me, New SavedEventArgs(TypeOfSave.SaveDuringRun, False))
		Catch ex As Exception
			' Restore original data
			If StorageID Then
				Bdata2.dStgFileClose(StorageID)
				StorageID = Nothing
			End If

			If Not _transactionWriter Is Nothing AndAlso _transactionWriter.TransactionActive Then
				_transactionWriter.EndTransaction(TransactionEndTypes.AbortTransaction)
			End If
			_isDirty = True
		End Try
	End Sub

	''' <summary>
	''' Like SaveDuringRun, but also writes environment variables and the APoint and RPoint tables,
	''' skips clean cycles including the last, and lets exceptions reach the caller. With the
	''' default flag it stamps an "Original Version" audit entry and marks the final save. With
	''' False it reports itself as a save during run.
	''' </summary>
	Public Sub SaveAfterRun(Optional ByVal setFinalSavePerformedFlag As Boolean = True)
		' Called outside the Try, so _transactionWriter is set whenever the Finally below runs.
		GetWriteAccess()

		Dim RPointText, APointText As StringBuilder
		Dim ReturnValue As Integer
		Dim ResultFileID As Integer

		Try
			' Start transaction
			_transactionWriter.BeginTransaction()

			' Create result file
			ResultFileID = Bdata2.dStgFileOpen(_transactionWriter.TempFileName, 1, 1)

			If ResultFileID = Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Bdata2.dGetLastErr).ToString.ToCharArray))
			End If

			' Set file information
			ReturnValue = ResultFileInformation.Save(ResultFileID)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Bdata2.dGetLastErr).ToString.ToCharArray))
			End If

			Dim environmentCollection As New StringBuilder
			Dim envVar As EnvironmentVariableItem

			' Add environment variables
			For Each envVar In _environmentVariables
				environmentCollection.Append(envVar.Key)
				environmentCollection.Append(Chr(61))
				environmentCollection.Append(envVar.Value)
				environmentCollection.Append(Chr(10))
			Next
			ReturnValue = Bdata2.dStmSave(ResultFileID, "Environment", environmentCollection.ToString, environmentCollection.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save APoint
			APointText = GetAreaPointTable()
			ReturnValue = Bdata2.dStmSave(ResultFileID, "APoint Table", APointText.ToString, APointText.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save RPoint
			RPointText = GetReportPointTable(Nothing)
			ReturnValue = Bdata2.dStmSave(ResultFileID, "RPoint Table", RPointText.ToString, RPointText.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' The audit entry and settings are stored into their app data stream before
			' AppDataStreams.Save so they are part of this write.
			If _auditTrail.Exists Then
				If setFinalSavePerformedFlag Then
					' Activate/retain audit trail
					_auditTrail.ActivateAuditTrail()
					_auditTrail.AddAuditTrailEntry("Original Version", "")
					_auditTrail.UpdateSettings()
					GetDataModifier.SetAppDataStream(DataManagementBase.AppDataStreams.AuditTrail, _auditTrail.SaveSettings.ToString)
				End If
			End If

			' Save appdata stream items
			ReturnValue = AppDataStreams.Save(ResultFileID)

			If ReturnValue <> 0 Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			Dim StreamID As Integer
			Dim CycleItem As CycleItem
			For Each CycleItem In _cycles
				If CycleItem.Dirty Then
					' Save cycle
					ReturnValue = Bdata2.dStgOpen(ResultFileID, "_Cycle " & CycleItem.Name, 3)
					If ReturnValue = Nothing Then
						Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
					End If
					StreamID = ReturnValue

					ReturnValue = CycleItem.SaveResultFile(StreamID)
					' The cycle storage is closed before its save result is checked, so a failing
					' cycle does not leave it open.
					Bdata2.dStgClose(StreamID)

					If ReturnValue <> Nothing Then
						Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
					End If
				End If
			Next

			' Save all data
			ReturnValue = Bdata2.dStgFileSave(ResultFileID, 0, "")
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Close result file
			ReturnValue = Bdata2.dStgFileClose(ResultFileID)
			ResultFileID = Nothing

			' Commit data
			_transactionWriter.EndTransaction(TransactionEndTypes.CommitTransaction)

			' Clears the manager flag and every cycle flag, because the setter is given False.
			IsDirty = False

			If setFinalSavePerformedFlag Then
				_finalSaveHasBeenPerformed = True
				RaiseEvent Saved(Me, New SavedEventArgs(TypeOfSave.FinalSaveAfterRun, False))
			Else
				RaiseEvent Saved(Me, New SavedEventArgs(TypeOfSave.SaveDuringRun, False))
			End If

		Catch ex As TransactedFileException
			' Only running out of space gets its own message; other transaction errors pass
			' unchanged.
			Select Case ex.Type
				Case TransactedFileExceptionTypes.NoSpaceLeft
					Throw New FileIOException(FileIOExceptionType.StorageMediaFullOrDamaged)
				Case Else
					Throw
			End Select
		Finally
			' Not applies to the whole comparison, so a handle is closed only while non-zero. The
			' success path zeroes it after closing so it is not closed twice.
			If Not ResultFileID = Nothing Then
				' Close file
				Bdata2.dStgFileClose(ResultFileID)
			End If
			' Aborts whenever commit was not reached.
			If (_transactionWriter.TransactionActive) Then
				_transactionWriter.EndTransaction(TransactionEndTypes.AbortTransaction)
			End If
		End Try
	End Sub

	''' <summary>
	''' After this, the collection properties return Nothing and IsDirty, the audit trail methods
	''' and the saves cannot run until OpenResultFile builds all six objects again.
	''' </summary>
	Public Sub CloseFile()
		If Not _transactionWriter Is Nothing Then
			_transactionWriter.Close()
			_transactionWriter = Nothing
		End If
		If Not _transactionReader Is Nothing Then
			_transactionReader.Close()
			_transactionReader = Nothing
		End If

		If Not _cycles Is Nothing Then
			For Each Cycle As CycleItem In _cycles
				Cycle.Dispose()
			Next
		End If

		_cycles = Nothing
		_appDataStreams = Nothing
		_auditTrail = Nothing
		_environmentVariables = Nothing
		_method = Nothing
		_resultFileInformation = Nothing
	End Sub

	''' <summary>
	''' Does nothing when a writer is held. A reader is upgraded to a writer on the same source and
	''' closed only after the writer exists, so a failed upgrade keeps the snapshot. With neither,
	''' the file name recorded in the result file information is used.
	''' </summary>
	Private Sub GetWriteAccess()
		If _transactionWriter Is Nothing Then
			Try
				If Not _transactionReader Is Nothing Then
					_transactionWriter = New TransactedFileWriter(_transactionReader.SourceFile, TransactedFileWriterModes.WriteAccess)
					If Not _transactionReader Is Nothing Then
						' Close stream
						_transactionReader.Close()
						_transactionReader = Nothing
					End If
				Else
					_transactionWriter = New TransactedFileWriter(_resultFileInformation.ResultFileName, TransactedFileWriterModes.WriteAccess)
				End If
			Catch TransEx As TransactedFileException
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			Catch expUnauth As UnauthorizedAccessException
				Throw New FileIOException(FileIOExceptionType.UnauthorizedAccess)
			Catch expIO As IOException
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			Catch ex As Exception
				Throw New FileIOException(FileIOExceptionType.FileNotFound)
			End Try
		End If
	End Sub

	''' <summary>
	''' Creates a new storage with dStgFileCreate instead of reopening one, so every section and
	''' every cycle is written whether dirty or not. The "Result File" class and
	''' COMPATIBILITY_VERSION written here are exactly what OpenResultFile checks on reading.
	''' </summary>
	Private Sub InternalSaveResultFile()
		Dim CycleItem As CycleItem
		Dim Descriptor As Integer
		Dim ReturnValue As Integer
		Dim ResultFileID As Integer
		If Not _allowSave Then Throw New ControlDataManagementException(ControlDataManagementExceptionType.FileOpenedAsReadOnly_CantSave)

		' A reader-only document is upgraded to a writer here, with the same exception mapping as
		' GetWriteAccess.
		If _transactionWriter Is Nothing Then
			Try
				_transactionWriter = New TransactedFileWriter(_transactionReader.SourceFile, TransactedFileWriterModes.WriteAccess)
				If Not _transactionReader Is Nothing Then
					' Close stream
					_transactionReader.Close()
					_transactionReader = Nothing
				End If
			Catch TransEx As TransactedFileException
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			Catch expUnauth As UnauthorizedAccessException
				Throw New FileIOException(FileIOExceptionType.UnauthorizedAccess)
			Catch expIO As IOException
				Throw New FileIOException(FileIOExceptionType.FileLocked)
			Catch ex As Exception
				Throw New FileIOException(FileIOExceptionType.FileNotFound)
			End Try
		End If

		' Start transaction
		_transactionWriter.BeginTransaction()

		Try
			' Create result file
			ReturnValue = Bdata2.dStgFileCreate(_transactionWriter.TempFileName, 1)
			If ReturnValue = Nothing Then
				ReturnValue = Bdata2.dGetLastErr
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If
			ResultFileID = ReturnValue

			' Set application name
			ReturnValue = Bdata2.dStgFileSetAppInfo(ResultFileID, ExeFileName, ShortExeVersion)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Set compability
			ReturnValue = Bdata2.dStgFileSetCompability(ResultFileID, "Result File", COMPATIBILITY_VERSION)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Set file information
			ReturnValue = ResultFileInformation.Save(ResultFileID)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save environment variables
			Dim environmentCollection As New StringBuilder
			Dim envVar As EnvironmentVariableItem

			' Add whole environment collection
			For Each envVar In _environmentVariables
				environmentCollection.Append(envVar.Key)
				environmentCollection.Append(Chr(61))
				environmentCollection.Append(envVar.Value)
				environmentCollection.Append(Chr(10))
			Next
			ReturnValue = Bdata2.dStmSave(ResultFileID, "Environment", environmentCollection.ToString, environmentCollection.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			If _auditTrail.Exists Then
				' Retain audit trail settings after the final save
				If _finalSaveHasBeenPerformed Then
					_auditTrail.UpdateSettings()
				End If
				GetDataModifier().SetAppDataStream(DataManagementBase.AppDataStreams.AuditTrail, _auditTrail.SaveSettings.ToString)
			End If

			' Save appdata stream items
			ReturnValue = AppDataStreams.Save(ResultFileID)
			If ReturnValue <> 0 Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save method
			If _method.Method.Length > 0 Then
				ReturnValue = Bdata2.dStgOpen(ResultFileID, "Method", 3)
				If ReturnValue = Nothing Then
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((Bdata2.dGetLastErr).ToString.ToCharArray))
				End If
				Descriptor = ReturnValue

				'Save properties
				Dim StreamData As New StringBuilder
				StreamData.Append("Name=")
				StreamData.Append(_method.Title)
				ReturnValue = Bdata2.dStmSave(Descriptor, "Properties", StreamData.ToString, StreamData.Length)
				If ReturnValue <> Nothing Then
					Bdata2.dStgClose(Descriptor)
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
				End If

				'Save method 
				ReturnValue = Bdata2.dStmSave(Descriptor, "Method", _method.Method, _method.Method.Length)
				If ReturnValue <> Nothing Then
					Bdata2.dStgClose(Descriptor)
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
				End If
				ReturnValue = Bdata2.dStgClose(Descriptor)
				Descriptor = Nothing

				If ReturnValue <> Nothing Then
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
				End If
			End If

			' Save APoint table
			Dim APointText As StringBuilder = GetAreaPointTable()
			ReturnValue = Bdata2.dStmSave(ResultFileID, "APoint Table", APointText.ToString, APointText.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save RPoint table
			Dim RPointText As StringBuilder = GetReportPointTable(Nothing)
			ReturnValue = Bdata2.dStmSave(ResultFileID, "RPoint Table", RPointText.ToString, RPointText.Length)
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Save cycle data
			For Each CycleItem In _cycles
				' Progress uses the cycle number, not the loop position. Cycles numbered 1 to 4
				' report 25, 50, 75 and 100, and other numbering gives other values.
				RaiseEvent FileProgress(Me, New FileProgressEventArgs(100 * CycleItem.CycleNumber / _cycles.Count, FileProgressType.FileSave))
				ReturnValue = Bdata2.dStgOpen(ResultFileID, "_Cycle " & CycleItem.Name, 3)
				If ReturnValue = Nothing Then
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
				End If
				Descriptor = ReturnValue

				' The storage is closed before the result is checked, so a failing cycle still
				' releases it.
				ReturnValue = CycleItem.SaveResultFile(Descriptor)
				Bdata2.dStgClose(Descriptor)

				If ReturnValue <> Nothing Then
					Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
				End If
			Next

			' Save all data
			ReturnValue = Bdata2.dStgFileSave(ResultFileID, 0, "")
			If ReturnValue <> Nothing Then
				Throw New FileIOException(FileIOExceptionType.GenericBDEFailure, New String((ReturnValue.ToString).ToCharArray))
			End If

			' Close result file
			ReturnValue = Bdata2.dStgFileClose(ResultFileID)
			ResultFileID = Nothing

			' Commit data
			_transactionWriter.EndTransaction(TransactionEndTypes.CommitTransaction)

			' Clear dirty flags
			IsDirty = False

		Catch ex As TransactedFileException
			Select Case ex.Type
				Case TransactedFileExceptionTypes.NoSpaceLeft
					Throw New FileIOException(FileIOExceptionType.StorageMediaFullOrDamaged)
				Case Else
					Throw
			End Select
		Catch exFile As FileIOException
			' Every GenericBDEFailure thrown above carries only the numeric code, so the
			' conversion succeeds. Known codes become specific exception types, and unknown ones
			' are rethrown as they are.
			If exFile.Type = FileIOExceptionType.GenericBDEFailure Then
				Select Case CType(exFile.Arguments(0), Integer)
					Case -52
						Throw New FileIOException(FileIOExceptionType.FileNotFound)
					Case -51
						Throw New FileIOException(FileIOExceptionType.FileLocked)
					Case -47
						Throw New FileIOException(FileIOExceptionType.StorageMediaFullOrDamaged)
					Case -75
						Throw New FileIOException(FileIOExceptionType.StorageMediaWriteProtected)
					Case -49
						Throw New FileIOException(FileIOExceptionType.FailedToAccessFile)
					Case -54
						Throw New FileIOException(FileIOExceptionType.FailedToAccessFile)
					Case -78
						Throw New FileIOException(FileIOExceptionType.FileLocked)
					Case -79
						Throw New FileIOException(FileIOExceptionType.DriveNotReady)
					Case -80
						Throw New FileIOException(FileIOExceptionType.FailedToAccessDisk)
					Case Else
						Throw
				End Select
			Else
				Throw
			End If

		Finally
			' Aborts when commit was not reached, and closes the storage only if its handle was
			' not already closed and zeroed on success.
			If (_transactionWriter.TransactionActive) Then
				_transactionWriter.EndTransaction(TransactionEndTypes.AbortTransaction)
			End If
			If ResultFileID > 0 Then
				Bdata2.dStgFileClose(ResultFileID)
			End If
		End Try
		' Reached only on success; exceptions skip the Finished notice here.
		RaiseEvent FileProgress(Me, New FileProgressEventArgs(100, FileProgressType.Finished))

	End Sub

	''' <summary>
	''' Returns the executable's file name without its folder, in short 8.3 form when the system
	''' provides one, such as MYAPPL~1.EXE. The buffer is the path length plus 32 null characters. A
	''' result of 0 falls back to the long path.
	''' </summary>
	Private ReadOnly Property ExeFileName() As String
		Get
			' This function pads the buffer with 32 characters.
			' As recommended in the MSDN.
			Dim PathBuffer As String = New String(vbNullChar, Application.ExecutablePath.Length + 32)
			Dim L As Integer
			Try
				L = APIGetShortPathName(Application.ExecutablePath, PathBuffer, PathBuffer.Length)
			Catch ex As DllNotFoundException
				' No kernel32 (Mono on Linux): the long path is used, as when the call fails.
			End Try

			If L = 0 Then
				PathBuffer = Application.ExecutablePath
			Else
				PathBuffer = PathBuffer.Substring(0, L)
			End If

			Return System.IO.Path.GetFileName(PathBuffer)
		End Get
	End Property

	Private ReadOnly Property ShortExeVersion() As Integer
		Get
			Dim VersionParts() As String = Application.ProductVersion.Split(CChar("."))

			Return CInt(VersionParts(0)) * 65536 + CInt(VersionParts(1))
		End Get
	End Property
#End Region

End Class
