' Loads and saves a published procedure as a storage file accessed through the dStg and dStm
' calls. An item holds a name, a GUID and a list of versions, and reaches its file through either
' a transacted reader or a transacted writer. Open reads the General stream and then the numbered
' Procedure substorages. Save writes the same layout back inside a write transaction that commits
' when every step succeeds and aborts on a nonzero BDE result or an exception.
' GetExclusiveWriteAccess swaps a reader for a writer, and ReleaseWriteAccess closes the writer
' and reopens a reader if one was dropped. A shared manager starts the procedures dialog,
' remembers the software name and version, and shows help topics.
Imports System.Windows.Forms
Imports Solrato.IO
Imports System.Text
Imports Solrato.ExceptionManagement
Imports Solrato.S200.PublishedProceduresManagement.AdministratePublishedProceduresDialogBox
Imports Solrato.S200.SharedModules

''' <summary>
''' Carries its kind as the enum member's name in the base exception, and Type parses that name
''' back, so each constructor only differs in the extra data passed to the base.
''' </summary>
Public Class PublishedProcedureManagementException
	Inherits SolratoException
	Public Sub New(ByVal type As PublishedProcedureManagementExceptionType)
		MyBase.New(type.ToString)
	End Sub
	Public Sub New(ByVal type As PublishedProcedureManagementExceptionType, ByVal exception As Exception)
		MyBase.New(type.ToString, exception)
	End Sub
	Public Sub New(ByVal type As PublishedProcedureManagementExceptionType, ByVal arguments() As String)
		MyBase.New(type.ToString, arguments)
	End Sub
	Public Sub New(ByVal type As PublishedProcedureManagementExceptionType, ByVal singleArgument As String)
		' Wraps the single argument in a one-element array so it reaches the same base constructor
		' as the array overload.
		MyBase.New(type.ToString, New String() {singleArgument})
	End Sub
	Public Overloads ReadOnly Property Type() As PublishedProcedureManagementExceptionType
		Get
			' The parse ignores case, so it accepts the stored name however the base returns its
			' casing; a base type string that names no member of the enum makes Enum.Parse throw.
			Return CType([Enum].Parse(GetType(PublishedProcedureManagementExceptionType), MyBase.Type, True), PublishedProcedureManagementExceptionType)
		End Get
	End Property
End Class

   ''' <summary>
   ''' An item reaches its file through at most one writer and one reader at a time. The writer
   ''' takes precedence for the file name, for saving and for reloading.
   ''' </summary>
   Public NotInheritable Class PublishedProcedureItem
       Private _name As String = ""
       Private _transactionWriter As TransactedFileWriter
       Private _transactionReader As TransactedFileReader
       ''' <summary>
       ''' A fresh GUID is given to every new item, and Open replaces it with the GUID stored in the
       ''' file.
       ''' </summary>
       Private _guid As String = System.Guid.NewGuid.ToString
       Private _publishedProcedureVersions As New PublishedProcedureVersionItemCollection
       ''' <summary>
       ''' Set only when GetExclusiveWriteAccess closes a reader, so that ReleaseWriteAccess knows
       ''' to reopen one on the same file.
       ''' </summary>
       Private _exclusiveAccessRemovedReadAccess As Boolean = False

       Public ReadOnly Property ActiveVersion() As PublishedProcedureVersionItem
           Get
               Return _publishedProcedureVersions.ActiveItem
           End Get
       End Property
       Public ReadOnly Property PublishedProcedureVersions() As PublishedProcedureVersionItemCollection
           Get
               Return _publishedProcedureVersions
           End Get
       End Property
       Public ReadOnly Property Name() As String
           Get
               Return _name
           End Get
       End Property
       Public ReadOnly Property GUID() As String
           Get
               Return _guid
           End Get
       End Property
       ''' <summary>
       ''' The writer's destination is preferred over the reader's source; with neither held the
       ''' result is an empty string.
       ''' </summary>
       Public ReadOnly Property FileName() As String
           Get
               If Not _transactionWriter Is Nothing Then
                   Return _transactionWriter.DestinationFile
               End If

               If Not _transactionReader Is Nothing Then
                   Return _transactionReader.SourceFile
               End If

               Return ""
           End Get
       End Property

       ''' <summary>
       ''' True exactly while a writer is held, whether or not a transaction is in progress.
       ''' </summary>
       Friend ReadOnly Property HasExclusiveAccess() As Boolean
           Get
               Return Not _transactionWriter Is Nothing
           End Get
       End Property
       ''' <summary>
       ''' Only Publish entries count. For example, versions 1 and 3 give 4. With no such
       ''' versions, the result is 1.
       ''' </summary>
       Friend Function GetNextProcedureVersionNumber() As Integer
           Dim maxVersion As Integer = 0
           For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
               If version.Type = PublishedProcedureVersionType.Publish Then
                   maxVersion = Math.Max(CInt(version.Version), maxVersion)
               End If
           Next
           maxVersion += 1
           Return maxVersion
       End Function
       ''' <summary>
       ''' Returns the first approved Publish entry in collection order, or Nothing.
       ''' </summary>
       Friend Function GetNextApprovedVersion() As PublishedProcedureVersionItem
           For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
               If (version.Type = PublishedProcedureVersionType.Publish) AndAlso (version.Status = PublishedProcedureVersionStatus.Approved) Then
                   Return version
               End If
           Next
           Return Nothing
       End Function
       ''' <summary>
       ''' Looks only at the last entry in collection order and expects the collection to hold at
       ''' least one entry. Any earlier Cancel entry is not considered.
       ''' </summary>
       Friend Function GetLastCancelledVersion() As PublishedProcedureVersionItem
           Dim lastVersion As PublishedProcedureVersionItem
           lastVersion = _publishedProcedureVersions(_publishedProcedureVersions.Count - 1)
           If lastVersion.Type = PublishedProcedureVersionType.Cancel Then
               Return lastVersion
           End If
           Return Nothing
       End Function
       ''' <summary>
       ''' Scans from newest to oldest. Cancel entries and cancelled Publish entries are
       ''' skipped. Returns Nothing if every entry is skipped.
       ''' </summary>
       Friend Function GetLastNonCancelledVersion() As PublishedProcedureVersionItem
           ' For example, entries [Publish v1 Approved, Publish v2 Canceled, Cancel] give v1. The
           ' Cancel entry is skipped by type and v2 by status.
           For i As Integer = _publishedProcedureVersions.Count - 1 To 0 Step -1
               Dim version As PublishedProcedureVersionItem = _publishedProcedureVersions(i)
               If version.Type = PublishedProcedureVersionType.Publish Then
                   Select Case version.Status
                       Case PublishedProcedureVersionStatus.Canceled
                       Case Else
                           Return version
                   End Select
               End If
           Next
           Return Nothing
       End Function
       Friend Sub SetName(ByVal newName As String)
           _name = newName
       End Sub
       ''' <summary>
       ''' Returns 0 when the file was written and committed, otherwise the BDE result code. In
       ''' every branch a writer must exist before DoFileSave runs, because DoFileSave writes only
       ''' through the writer.
       ''' </summary>
       Friend Function Save(Optional ByVal fileName As String = Nothing) As Integer

           ' A given name moves write access to that file. Without a name, an existing writer is
           ' reused, or an open reader is upgraded to a writer on its source file. With neither a
           ' writer nor a reader, NoFileNameSupplied is thrown.
           If Not fileName Is Nothing Then
               'user has provided a filename to save to. This is useful for the "save as" option.
               GetExclusiveWriteAccess(fileName)
               fileName = _transactionWriter.TempFileName
           ElseIf Not _transactionWriter Is Nothing Then
               fileName = _transactionWriter.TempFileName
           ElseIf Not _transactionReader Is Nothing Then
               'This is a remnant from before where the developers allowed for saving. Better way then is no to to so, but to force the writertransaction.
               GetExclusiveWriteAccess(_transactionReader.SourceFile)
               fileName = _transactionWriter.TempFileName
           ElseIf fileName Is Nothing Then
               Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.NoFileNameSupplied)
           End If

           Return DoFileSave()
       End Function

       ''' <summary>
       ''' BDE failures come back as a nonzero return code, other exceptions are rethrown; either
       ''' way the file is closed and the transaction undone.
       ''' </summary>
       Private Function DoFileSave() As Integer

           Dim returnValue As Integer

           Dim fileGroup As Integer
           Dim bdeResult As Integer

           Dim versionCounter As Integer
           Dim versionGroup As Integer
           Dim sGeneralInfo As String

           Dim stringHash As New System.Text.StringBuilder

           Try
               ' The storage file is created at the path BeginTransaction returns. Every write
               ' below therefore stays inside the writer's transaction until EndTransaction
               ' commits or aborts it.
               Dim FullFileEntryName As String = _transactionWriter.BeginTransaction
               fileGroup = dStgFileCreate(FullFileEntryName, 0)
               ' A zero handle means creation failed; the code comes from dGetLastErr. Exit Try
               ' leaves returnValue nonzero, so the Finally block aborts the transaction.
               If fileGroup = 0 Then
                   bdeResult = dGetLastErr()
                   returnValue = bdeResult
                   Exit Try
               End If
               ' The General stream is "Version=1", "Name=..." and "GUID=..." separated by line
               ' feeds, with a hash appended. Open parses this layout. A name containing a line
               ' feed would be split on reload.
               stringHash.Append("Version=1")
               stringHash.Append(Chr(10))
               stringHash.Append("Name=")
               stringHash.Append(_name)
               stringHash.Append(Chr(10))
               stringHash.Append("GUID=")
               stringHash.Append(_guid)
               ' HashKeyManager appends a hash to the text; Open removes it again with
               ' RemoveHashFromString before parsing.
               sGeneralInfo = HashKeyManager.AddHashToString(stringHash.ToString)

               ' save general procedure info
               bdeResult = dStmSave(fileGroup, "General", sGeneralInfo, sGeneralInfo.Length)
               If bdeResult <> 0 Then
                   returnValue = bdeResult
                   Exit Try
               End If

               ' iterate through versions
               versionCounter = 1
               For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
                   Try
                       ' open version substorage
                       versionGroup = dStgOpen(fileGroup, "Procedure" & versionCounter.ToString, 3)
                       If versionGroup = 0 Then
                           bdeResult = dGetLastErr()
                           returnValue = bdeResult
                           ' Returning here still runs the inner Finally first, which closes the
                           ' substorage, before the outer Finally closes the file.
                           Return returnValue
                       End If
                       ' save version data in version substorage
                       bdeResult = version.Save(versionGroup)
                       If bdeResult <> 0 Then
                           returnValue = bdeResult
                           Return returnValue
                       End If
                   Finally
                       ' close version substorage
                       If versionGroup <> 0 Then
                           dStgClose(versionGroup)
                           versionGroup = 0
                       End If
                   End Try
                   versionCounter += 1
               Next

               bdeResult = dStgFileSave(fileGroup, 0, "")
               If bdeResult <> 0 Then
                   returnValue = bdeResult
                   Exit Try
               End If
               dStgFileClose(fileGroup)
               ' Clearing the handle right after closing keeps the Catch and Finally blocks from
               ' closing the file a second time if EndTransaction fails.
               fileGroup = 0

               ' The commit happens only after the storage file is saved and closed, so a
               ' half-written file is never committed.
               _transactionWriter.EndTransaction(TransactionEndTypes.CommitTransaction)
           Catch ex As Exception
               If fileGroup <> 0 Then
                   dStgFileClose(fileGroup)
                   fileGroup = 0
               End If
               _transactionWriter.EndTransaction(TransactionEndTypes.AbortTransaction)

               ' The exception is rethrown unchanged after the cleanup. Only BDE results come back
               ' as return codes.
               Throw
           Finally
               ' A nonzero BDE result, returned from inside the version loop too, closes the file
               ' and undoes the transaction as an exception does.
               If returnValue <> 0 Then
                   If fileGroup <> 0 Then
                       dStgFileClose(fileGroup)
                   End If
                   _transactionWriter.EndTransaction(TransactionEndTypes.AbortTransaction)
               End If
           End Try
           Return returnValue
       End Function
       ''' <summary>
       ''' A writer for the same full path (compared case-insensitively) is kept, and its temp file
       ''' is read. A writer for another path is closed and replaced by a reader, so write access is
       ''' lost. A reader for another path is replaced.
       ''' </summary>
       Friend Sub Open(ByVal fileName As String, ByVal performHashVerification As Boolean)
           If Not _transactionWriter Is Nothing Then
               If String.Compare(System.IO.Path.GetFullPath(fileName), System.IO.Path.GetFullPath(_transactionWriter.DestinationFile), True) <> 0 Then
                   _transactionWriter.Close()
                   _transactionWriter = Nothing
                   _transactionReader = New TransactedFileReader(fileName)
               End If
           ElseIf Not _transactionReader Is Nothing Then
               If String.Compare(System.IO.Path.GetFullPath(fileName), System.IO.Path.GetFullPath(_transactionReader.SourceFile), True) <> 0 Then
                   _transactionReader.Close()
                   _transactionReader = New TransactedFileReader(fileName)
               End If
           Else
               _transactionReader = New TransactedFileReader(fileName)
           End If

           Dim fileGroup As Integer
           Dim bdeResult As Integer
           Dim versionCounter As Integer
           Dim versionGroup As Integer
           Try
               If Not _transactionWriter Is Nothing Then
                   ' With a writer, reading goes through a transaction on its temp file. The
                   ' Finally block ends that transaction with DiscardUndo and leaves the writer
                   ' open.
                   _transactionWriter.BeginTransaction()
                   fileGroup = dStgFileOpen(_transactionWriter.TempFileName, 0, 0)
               Else
                   fileGroup = dStgFileOpen(_transactionReader.TempFileName, 0, 0)
               End If

               ' A zero handle becomes a FileOpenError whose argument is "BDE Error=" followed by
               ' the last error code.
               If fileGroup = 0 Then
                   Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.FileOpenError, New String() {"BDE Error=" & dGetLastErr().ToString})
               End If

               Dim streamSize As Integer
               bdeResult = dStmGetSize(fileGroup, "General", streamSize)
               ' A buffer of spaces as long as the reported stream size is filled by dStmLoad,
               ' then cut back to the size the load reports.
               Dim sLines As String = Space(streamSize)
               bdeResult = dStmLoad(fileGroup, "General", sLines, sLines.Length, streamSize)
               If bdeResult <> 0 Then
                   Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.FileOpenError, New String() {"BDE Error=" & bdeResult.ToString})
               End If
               sLines = sLines.Substring(0, streamSize)
               ' performHashVerification is passed through unchanged, so the caller decides
               ' whether the appended hash is checked.
               sLines = Solrato.S200.PublishedProceduresManagement.HashKeyManager.RemoveHashFromString(sLines, performHashVerification)
               ' parse saved general version data
               Dim saLines As String() = sLines.Split(Chr(10))
               Dim sParamName As String
               Dim sParamValue As String
               Dim saParamPair As String()
               Dim i As Integer = 0
               While i < saLines.Length
                   ' Every line must contain "=". Only the first "=" splits the line, so the
                   ' value may itself hold "=".
                   saParamPair = saLines(i).Split(New Char() {"="c}, 2)
                   sParamName = saParamPair(0)
                   sParamValue = saParamPair(1)
                   ' Keys match in any case, so "name=Test" sets _name to "Test". The Version line
                   ' and unknown keys are ignored, and a repeated key keeps its last value.
                   Select Case sParamName.ToUpper
                       Case "NAME" : _name = sParamValue
                       Case "GUID" : _guid = sParamValue
                   End Select
                   i += 1
               End While

               ' iterate through versions
               versionCounter = 1
               ' The old versions are dropped before reading. If a later step throws, the
               ' collection holds only the entries read before the failure.
               _publishedProcedureVersions = New PublishedProcedureVersionItemCollection()
               Do
                   Try
                       versionGroup = dStgOpen(fileGroup, "Procedure" & versionCounter.ToString, 0)
                       If versionGroup = 0 Then
                           bdeResult = dGetLastErr()
                           ' Versions are read from Procedure1 upward until opening one fails with
                           ' -42. Any other nonzero code raises FileOpenError.
                           If bdeResult = -42 Then
                               Exit Do ' No more versions
                           ElseIf bdeResult <> 0 Then
                               Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.FileOpenError, New String() {"BDE Error=" & bdeResult.ToString})
                           End If
                       End If
                       Dim version As New PublishedProcedureVersionItem
                       ' Each version loads itself from its own substorage, with the same
                       ' hash-verification choice as the General stream.
                       bdeResult = version.Open(versionGroup, performHashVerification)
                       If bdeResult <> 0 Then
                           Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.FileOpenError, New String() {"BDE Error=" & bdeResult.ToString})
                       End If
                       _publishedProcedureVersions.Add(version)
                   Finally
                       If versionGroup <> 0 Then
                           dStgClose(versionGroup)
                           versionGroup = 0
                       End If
                   End Try
                   versionCounter += 1
               Loop

           Catch
               ' On any failure, both the writer and the reader are closed and cleared, so the
               ' item holds no file afterwards and FileName returns an empty string.
               If Not _transactionWriter Is Nothing Then
                   _transactionWriter.Close()
                   _transactionWriter = Nothing
               End If

               If Not _transactionReader Is Nothing Then
                   _transactionReader.Close()
                   _transactionReader = Nothing
               End If
               Throw
           Finally
               If fileGroup <> 0 Then
                   dStgFileClose(fileGroup)
               End If
               If Not _transactionWriter Is Nothing Then
                   _transactionWriter.EndTransaction(TransactionEndTypes.DiscardUndo)
               End If
           End Try
       End Sub
       ''' <summary>
       ''' Reopens the current file. Because the path matches, Open keeps the current writer or
       ''' reader instead of replacing it. Without either, NoFileNameSupplied is thrown.
       ''' </summary>
       Friend Sub ReloadFile(ByVal performHashVerification As Boolean)
           If Not _transactionWriter Is Nothing Then
               Open(_transactionWriter.DestinationFile, performHashVerification)
           ElseIf Not _transactionReader Is Nothing Then
               Open(_transactionReader.SourceFile, performHashVerification)
           Else
               Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.NoFileNameSupplied)
           End If
       End Sub

       ''' <summary>
       ''' A writer already on the same full path (compared case-insensitively) is kept. Otherwise a
       ''' new writer is opened in WriteAccess mode when the file exists, or in Create mode when it
       ''' does not.
       ''' </summary>
       Friend Sub GetExclusiveWriteAccess(ByVal fileName As String)
           If Not _transactionWriter Is Nothing Then
               'We may already have open a write on a different file. If so, force a close. This part is also a result of the hole save("anyfilename") system that should have ended with this class.
               If String.Compare(System.IO.Path.GetFullPath(fileName), System.IO.Path.GetFullPath(_transactionWriter.DestinationFile), True) <> 0 Then
                   _transactionWriter.Close()
                   _transactionWriter = Nothing
               End If
           End If

           If _transactionWriter Is Nothing Then
               If System.IO.File.Exists(fileName) Then
                   _transactionWriter = New TransactedFileWriter(fileName, TransactedFileWriterModes.WriteAccess)
               Else
                   _transactionWriter = New TransactedFileWriter(fileName, TransactedFileWriterModes.Create)
               End If
           End If
           If Not _transactionReader Is Nothing Then
               'As a precaution, close all "Read only" transactions, in case internally they still points to the file and we try to delete it.
               _transactionReader.Close()
               _transactionReader = Nothing
               _exclusiveAccessRemovedReadAccess = True
           End If
       End Sub
       ''' <summary>
       ''' Does nothing when no writer is held. A failure while reopening the reader is swallowed
       ''' and leaves no reader, and the writer is always closed and cleared in the Finally block.
       ''' </summary>
       Friend Sub ReleaseWriteAccess()
           If Not _transactionWriter Is Nothing Then
               Try
                   'close all "Read*" transactions, in case internally they still point to the file. This is typically the case when all we did was add comments and attachments. 
                   'We will need to access the temp file directly in an attempt to delete it.
                   If _transactionReader Is Nothing And _exclusiveAccessRemovedReadAccess Then
                       ' The reader is reopened on the writer's destination, so after release the
                       ' item again reads the file it was last writing.
                       _transactionReader = New TransactedFileReader(_transactionWriter.DestinationFile)
                   End If
                   _exclusiveAccessRemovedReadAccess = False
               Catch ex As Exception
                   _transactionReader = Nothing
               Finally
                   _transactionWriter.Close()
                   _transactionWriter = Nothing
               End Try
           End If
       End Sub
   End Class

   Public Class PublishedProceduresManager
       ''' <summary>
       ''' These shared fields hold the values from the most recent AdministrateProcedures or
       ''' RunProcedures call. Each call overwrites them for every later reader of SoftwareName and
       ''' SoftwareVersion.
       ''' </summary>
       Private Shared _softwareName As String = ""
       Private Shared _softwareVersion As String = ""

       ''' <summary>
       ''' The values are stored before DoModal runs, so code reached from the dialog sees this
       ''' call's software name and version. The restricted-user flag is always False here.
       ''' </summary>
       Public Shared Sub AdministrateProcedures(ByVal formParent As Form, ByVal publishedProceduresDirectory As String, ByVal templateDirectory As String, ByVal softwareName As String, ByVal softwareVersion As String)
           Dim selectedProcedureToRun As RunProcedureItem = Nothing
           _softwareName = softwareName
           _softwareVersion = softwareVersion
           DoModal(formParent, PublishedProcedureDialogStyle.Administrate, publishedProceduresDirectory, templateDirectory, selectedProcedureToRun, False)

       End Sub
       Public Shared Function RunProcedures(ByVal formParent As Form, ByVal publishedProceduresDirectory As String, ByVal templateDirectory As String, ByVal softwareName As String, ByVal softwareVersion As String, Optional ByVal isRestrictedUser As Boolean = False) As RunProcedureItem

           Dim selectedProcedureToRun As RunProcedureItem = Nothing
           _softwareName = softwareName
           _softwareVersion = softwareVersion
           ' The selection is returned only when DoModal yields DialogResult.OK; any other result
           ' gives Nothing.
           If DoModal(formParent, PublishedProcedureDialogStyle.Run, publishedProceduresDirectory, templateDirectory, selectedProcedureToRun, isRestrictedUser) <> System.Windows.Forms.DialogResult.OK Then
               selectedProcedureToRun = Nothing
           End If
           Return selectedProcedureToRun

       End Function

       Friend Shared ReadOnly Property SoftwareName() As String
           Get
               Return _softwareName
           End Get
       End Property

       Friend Shared ReadOnly Property SoftwareVersion() As String
           Get
               Return _softwareVersion
           End Get
       End Property

       ''' <summary>
       ''' Each member name becomes part of a help topic identifier, so renaming a member changes
       ''' the topic that is looked up.
       ''' </summary>
       Friend Enum HelpTopics
           Administrate
           Run
           CancelPublication
           NewProcedureVersion
           ProcedureVersions
           ViewProcedureVersion
       End Enum

       Friend Shared Sub MyShowHelpTopic(ByVal owner As System.Windows.Forms.Form, ByVal topic As HelpTopics)
           Try
               ' The topic is "PublishedProcedures_" followed by the enum name; for example,
               ' HelpTopics.Run gives "PublishedProcedures_Run".
               Solrato.Help.HelpManager.Instance.ShowHelp(owner, System.Windows.Forms.HelpNavigator.Topic, "PublishedProcedures_" & topic.ToString)
           Catch exception As System.Exception
               ' Help failures are shown in a dialog owned by the given form instead of reaching
               ' the caller.
               Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(owner, exception)
           End Try
       End Sub
   End Class
