' An MDI child window that edits the text of an MDL method, holding it in _methodTextBox and
' tracking unsaved edits in _dirty. One of the Show overloads, or ShowRestoredMethod, fills the
' title, file name and text and then calls ArrangeWindows to lay out the sibling windows. Saving
' writes the text as Windows-1252, asking for a file name when _fileName is Nothing. Running goes
' through the InstrumentManager singleton: the text is syntax-checked by PrerunMethod, a
' RunDataManager is prepared and kept in _runData, and the RunReady event later clears that state.
' OnClosing asks to save unless CloseWithoutQuestions was called, and during a run it hands the
' text to _runData so the window can be restored later.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.InstrumentManagement.MethodParsing
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Data.ControlDataManagement
Imports System.IO
Imports System.Text
Imports Solrato.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports Solrato.S200.Control.InstrumentManagement.MethodSteps


Public Class MethodForm

    Private Const EM_LINEINDEX As Integer = &HBB

#Region "Windows APIs"
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
    (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, _
    ByVal lParam As Integer) As Integer

    Private Const SW_SHOWNOACTIVATE As Integer = 4
    Private Const SW_SHOWMINNOACTIVE As Integer = 7
    ' The Win32 Declaration of the API
    Public Declare Function ShowWindow Lib "user32" ( _
        ByVal hwnd As System.IntPtr, _
        ByVal nCmdShow As Integer) As Integer
#End Region

    ''' <summary>
    ''' Nothing means the method has no file yet. SaveMethod then asks for a name, and Title falls
    ''' back to _methodTitle.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Caption used as the title while _fileName is Nothing, or the method title inside a result
    ''' file.
    ''' </summary>
    Private _methodTitle As String
    ''' <summary>
    ''' Set on every TextChanged, including text assigned in code. It is cleared by a successful
    ''' save, and set explicitly by the result-file and restore Show paths.
    ''' </summary>
    Private _dirty As Boolean
    ''' <summary>
    ''' An empty string means the method does not belong to a result file. The IsMemberOfResultFile
    ''' overloads read its Length, so it is kept non-Nothing.
    ''' </summary>
    Private _memberOfResultFile As String = ""

    ''' <summary>
    ''' RunReady shows the form again only while this is False.
    ''' </summary>
    Private _disposed As Boolean
    ''' <summary>
    ''' Assigned only when this form starts a run, so the WithEvents handlers RunReady and
    ''' CleanWorkSpace react only to that run. It is set back to Nothing when the run ends or fails
    ''' to start.
    ''' </summary>
    Private WithEvents _instrumentManager As InstrumentManager
    ''' <summary>
    ''' Set by CloseWithoutQuestions; OnClosing then skips QuerySave.
    ''' </summary>
    Private _closeWithoutQuestions As Boolean
    ''' <summary>
    ''' Non-Nothing from a successful run start until RunReady; IsThisTheRunningMethod and OnClosing
    ''' read it.
    ''' </summary>
    Private _runData As RunDataManager

    ''' <summary>
    ''' Shared counter numbering untitled windows. Each new-method Show overload adds one before
    ''' building the default name, so the third untitled window opened in a session gets index 3.
    ''' </summary>
    Private Shared _newMethodIndex_st As Integer

    ''' <summary>
    ''' Page settings shared by all method windows, created on the first read from the global
    ''' printer settings. Margins are in hundredths of an inch, so the left margin is one inch and
    ''' the others are half an inch.
    ''' </summary>
    Private Shared Property PrintPageSettings() As PageSettings
        Get

            If _printPageSettings_st Is Nothing Then
                _printPageSettings_st = New PageSettings([Global].printerSettings_gb)
                _printPageSettings_st.Margins = New Margins(100, 50, 50, 50)
            End If
            Return _printPageSettings_st
        End Get
        Set(ByVal Value As PageSettings)
            _printPageSettings_st = Value
        End Set
    End Property
    Private Shared _printPageSettings_st As PageSettings

    Public ReadOnly Property FileName() As String
        Get
            FileName = _fileName
        End Get
    End Property

    ''' <summary>
    ''' For a saved method the title comes from the file path; otherwise the stored _methodTitle is
    ''' used.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            If _fileName Is Nothing Then
                Title = _methodTitle
            Else
                Title = S200Utils.GetFileTitle(_fileName)
            End If
        End Get
    End Property

    Public ReadOnly Property IsThisTheRunningMethod() As Boolean
        Get
            Return (_runData IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property MemberOfResultFileNaem() As String
        Get
            MemberOfResultFileNaem = _memberOfResultFile
        End Get
    End Property

    Public ReadOnly Property Dirty() As Boolean
        Get
            Return _dirty
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' After the base Show, a maximized child hides and reshows the parent's menu strip inside
    ''' SuspendLayout/ResumeLayout. This forces the strip to lay itself out again.
    ''' </summary>
    Public Overloads Sub Show()
        MyBase.Show()
        If Me.WindowState = FormWindowState.Maximized Then
            Me.MdiParent.MainMenuStrip.SuspendLayout()
            Me.MdiParent.MainMenuStrip.Visible = False
            Me.MdiParent.MainMenuStrip.Visible = True
            Me.MdiParent.MainMenuStrip.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Shows a method loaded from a file.
    ''' </summary>
    Public Overloads Sub Show(ByVal mdiParent As Form, ByVal fileName As String, _
                              ByVal methodText As String)
        Dim dirty_l As Boolean

        ' Assigning _methodTextBox.Text raises TextChanged, which sets _dirty, so the earlier
        ' value is saved here and restored after the text is loaded.
        dirty_l = _dirty
        _fileName = fileName
        _methodTextBox.Text = methodText
        ' Puts the caret at the start with nothing selected.
        _methodTextBox.SelectionStart = 0
        _methodTextBox.SelectionLength = 0
        _dirty = dirty_l
        _methodTitle = S200Utils.GetFileTitle(fileName)
        Me.Text = _methodTitle
        Me.MdiParent = mdiParent
        MyBase.Show()
        ArrangeWindows()
    End Sub

    ''' <summary>
    ''' Opens an empty, untitled method named from the shared counter; _dirty is kept across the
    ''' text assignment.
    ''' </summary>
    Public Overloads Sub Show(ByVal mdiParent As Form)
        Dim dirty_l As Boolean

        dirty_l = _dirty
        _newMethodIndex_st += 1
        _methodTitle = StringTable.GetString(StringTable.OneParameterStringResourceId.MethodDefaultFormName, _newMethodIndex_st)
        Me.Text = _methodTitle
        _methodTextBox.Text = ""
        _fileName = Nothing
        _dirty = dirty_l
        Me.MdiParent = mdiParent
        MyBase.Show()
        ArrangeWindows()
    End Sub

    ''' <summary>
    ''' Opens untitled text, for example a copy. It ends in Me.Show, the parameterless overload, so
    ''' the menu strip refresh for a maximized window also runs here.
    ''' </summary>
    Public Overloads Sub Show(ByVal mdiParent As Form, ByVal methodText As String)
        Dim dirty_l As Boolean

        dirty_l = _dirty
        _newMethodIndex_st += 1
        _methodTitle = StringTable.GetString(StringTable.OneParameterStringResourceId.MethodDefaultFormName, _newMethodIndex_st)
        Me.Text = _methodTitle
        _methodTextBox.Text = methodText
        _methodTextBox.SelectionStart = 0
        _methodTextBox.SelectionLength = 0
        _fileName = Nothing
        _dirty = dirty_l
        Me.MdiParent = mdiParent
        Me.Show()
        ArrangeWindows()
    End Sub

    ''' <summary>
    ''' Shows a method stored inside a result file. It stays untitled (_fileName Nothing) and is
    ''' marked clean. The caption joins the result file title and the method title, for example
    ''' "Run5: Gradient".
    ''' </summary>
    Public Overloads Sub Show(ByVal mdiParent As Form, ByVal resultFileName As String, _
                      ByVal methodTitle As String, ByVal methodText As String)
        _memberOfResultFile = resultFileName
        _fileName = Nothing
        _methodTextBox.Text = methodText
        _methodTextBox.SelectionStart = 0
        _methodTextBox.SelectionLength = 0
        _dirty = False
        _methodTitle = methodTitle
        Me.Text = S200Utils.GetFileTitle(resultFileName) & ": " & methodTitle
        Me.MdiParent = mdiParent
        MyBase.Show()
        ArrangeWindows()
    End Sub

    ''' <summary>
    ''' Rebuilds a window from state stored by OnClosing during a run. The caller supplies dirty, so
    ''' unsaved edits stay flagged after the restore.
    ''' </summary>
    Public Sub ShowRestoredMethod(ByVal mdiParent As Form, _
                                  ByVal fileName As String, _
                                  ByVal methodTitle As String, _
                                  ByVal methodText As String, _
                                  ByVal dirty As Boolean)
        Try
            Dim activeMdiChild As Form = Nothing
            _fileName = fileName
            _methodTextBox.Text = methodText
            _methodTextBox.SelectionStart = 0
            _methodTextBox.SelectionLength = 0
            ' Set after the text assignment so the TextChanged handler does not overwrite the
            ' restored value.
            _dirty = dirty
            _methodTitle = methodTitle
            ' The active child is read before this form joins the MDI parent, so it reflects the
            ' window that was active before the restore.
            If [Global].mainForm_gb.ActiveMdiChild IsNot Nothing Then
                activeMdiChild = [Global].mainForm_gb.ActiveMdiChild
            End If
            Me.Text = _methodTitle
            Me.MdiParent = mdiParent
            If activeMdiChild Is Nothing Then
                MyBase.Show()
                ArrangeWindows()
            Else
                Me.WindowState = FormWindowState.Minimized
                ' When another MDI child is active, the restored window opens minimized
                ' without taking activation. The active window and the layout stay as they
                ' are.
                ' Without user32 (Mono) the window is shown minimized as it is.
                Try
                    ShowWindow(Me.Handle, SW_SHOWMINNOACTIVE)
                Catch ex As DllNotFoundException
                Catch ex As EntryPointNotFoundException
                End Try
                MyBase.Show()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub
    '*******************************************************************
    '* CloseWithoutQuestions, the form closes also when '_dirty' or when '_runData'.
    '*******************************************************************
    Public Sub CloseWithoutQuestions()
        ' Because of the flag, OnClosing does not call QuerySave. It still stores the text for
        ' restoring while _runData is set.
        _closeWithoutQuestions = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Recomputes menu and editor enablement from the current instrument state on every call.
    ''' Editing commands need MethodState at or below Idle. Running needs exactly Idle and an
    ''' instrument that is not busy, while pre-running accepts any state up to Idle when not busy.
    ''' </summary>
    Public Sub UpdateUserInterface()
        Try
            Dim instrumentBusy_l As Boolean = StateManager.Instance.InstrumentBusy
            Dim instrumentState_l As InstrumentState = InstrumentManager.Instance.InstrumentState

            _adjustMinutesMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle) _
                AndAlso Not instrumentBusy_l
            _adjustSecondsMenuItem.Enabled = _adjustMinutesMenuItem.Enabled

            _findMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)
            _replaceMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)
            _commentSelectionMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)
            _uncommentSelectionMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)
            _selectAllMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)

            _runMethodMenuItem.Enabled = (instrumentState_l.MethodState = MethodState.Idle) _
                AndAlso Not instrumentBusy_l
            _prerunMethodMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle) _
                AndAlso Not instrumentBusy_l

            ' Service popup menu item:
            If StateManager.Instance.ServiceModeLevel = ServiceModeLevels.None Then
                _servicePopupMenuItem.Visible = False
            Else
                _servicePopupMenuItem.Visible = True
                ' The service menu copies its caption from the main form's service menu.
                _servicePopupMenuItem.Text = [Global].mainForm_gb._servicePopupMenuItem.Text
                _rackBaseForPrerunMenuItem.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)
            End If

            ' Disabling the editor above Idle keeps the running method's text from being edited.
            _methodTextBox.Enabled = (instrumentState_l.MethodState <= MethodState.Idle)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only top-level menu items are switched; submenu items keep their own Enabled value but
    ''' cannot be reached while their parent is disabled.
    ''' </summary>
    Public Sub EnableUserInterface(ByVal enable As Boolean)
        Try
            Dim menuItem As ToolStripMenuItem
            For Each menuItem In _mainMenu.Items
                menuItem.Enabled = enable
            Next
            _methodTextBox.Enabled = enable
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the window may close: the text is clean, the user answered No, or the save
    ''' succeeded. Cancel or a failed save returns False. The prompt differs for untitled and
    ''' file-backed methods.
    ''' </summary>
    Public Function QuerySave() As Boolean

        If _dirty Then
            Dim result As DialogResult = DialogResult.Yes

            If _fileName Is Nothing Then
                result = MyMessageBox.Show(OneParameterMessageResourceId.MethodQuerySaveNew, _
                                            Me.Text, MessageBoxButtons.YesNoCancel, _
                                            MessageBoxIcon.Question)
            Else
                result = MyMessageBox.Show(OneParameterMessageResourceId.MethodQuerySaveFile, _
                                            Me.Text, MessageBoxButtons.YesNoCancel, _
                                            MessageBoxIcon.Question)
            End If
            Select Case result
                Case DialogResult.Yes
                    Return SaveMethod()
                ' No leaves the Select and reaches Return True, discarding the edits.
                Case DialogResult.No
                Case Else
                    Return False
            End Select
        End If
        Return True
    End Function

    Public Function IsMemberOfResultFile() As Boolean
        Return (_memberOfResultFile.Length > 0)
    End Function

    ''' <summary>
    ''' Compares the whole path case-insensitively, so "C:\R\A.res" matches "c:\r\a.RES".
    ''' </summary>
    Public Function IsMemberOfResultFile(ByVal resultFileName As String) As Boolean
        If _memberOfResultFile.Length <= 0 Then
            Return False
        Else
            Return (String.Compare(resultFileName, _memberOfResultFile, True) = 0)
        End If
    End Function

    ''' <summary>
    ''' Publishes the full method text as the report variable "Method".
    ''' </summary>
    Public Sub PrepareReportSection(ByVal e As ReportControl.PrepareReportSectionEventArgs)
        e.Variables.SetVariable("Method", _methodTextBox.Text)
    End Sub

    ''' <summary>
    ''' Every non-method child is minimized. When at most one method window is visible, the active
    ''' child is maximized; otherwise the children are tiled vertically. Callers that are closing
    ''' hide the form first so it is not counted.
    ''' </summary>
    Private Sub ArrangeWindows(Optional ByVal unloadingForm As Boolean = False)
        Dim methodWindowCount As Integer = 0
        'Arrange child windows. Activate the new one only if no method windows is visible.
        Dim form_l As Form
        For Each form_l In Me.MdiParent.MdiChildren
            If TypeOf form_l Is MethodForm Then
                If form_l.Visible Then methodWindowCount += 1
            Else
                form_l.WindowState = FormWindowState.Minimized
            End If
        Next

        If methodWindowCount <= 1 Then
            If MdiParent.ActiveMdiChild IsNot Nothing Then
                MdiParent.ActiveMdiChild.WindowState = FormWindowState.Maximized
            End If
        Else
            MdiParent.LayoutMdi(MdiLayout.TileVertical)
        End If
    End Sub

    ''' <summary>
    ''' PrerunMethod returns text with an error line beginning "&gt;&gt;". The caret goes to the
    ''' start of the line after that marker, then steps down up to five more lines, scrolling at
    ''' each so they come into view, and returns to the first line. For "A\n&gt;&gt;err\nB\nC" the
    ''' marker is found at 1, the next line feed at 7, so the caret lands on "B" at 8. If the marker
    ''' line has no following line feed, start becomes 0 and the loop is skipped.
    ''' </summary>
    Private Sub MarkMethodError()
        Dim s As String = _methodTextBox.Text
        Dim selLine As Integer = 0, linesLeft As Integer = 5
        Dim start As Integer = s.IndexOf(vbLf & ">>")
        If start >= 0 Then
            start = s.IndexOf(vbLf, start + 1)
            start += 1
            If start < s.Length Then
                _methodTextBox.Select(start, 0)
                _methodTextBox.ScrollToCaret()
            End If
            selLine = start
            ' Mark first line in subroutine also
            While linesLeft > 0 AndAlso selLine > 0
                selLine = s.IndexOf(vbLf, selLine)
                If selLine > 0 AndAlso selLine + 1 < s.Length Then
                    selLine += 1 ' Goto next line
                    _methodTextBox.Select(selLine, 0)
                    _methodTextBox.ScrollToCaret()
                End If
                linesLeft -= 1
            End While
            If start < _methodTextBox.Text.Length Then
                _methodTextBox.Select(start, 0)
            End If
        End If
        ' Gives the editor focus so the caret at the marked line is visible.
        _methodTextBox.Select()
    End Sub

    ''' <summary>
    ''' Overwrites the whole file (append False) with the editor text. Success clears _dirty and
    ''' records the file as recent. Each failure is shown as a message and leaves the result False;
    ''' any IOException gets the read-only disk message.
    ''' </summary>
    Private Function SaveMethodAs(ByVal methodFile As String) As Boolean
        SaveMethodAs = False

        Try
            ' Characters the Windows-1252 code page lacks are written as the encoding's
            ' replacement character.
            Dim writer As New StreamWriter(methodFile, False, Encoding.GetEncoding(1252))
            Try
                writer.Write(_methodTextBox.Text)
                SaveMethodAs = True
                _dirty = False
                [Global].mainForm_gb.AddRecentFile(methodFile)
            Finally
                ' Closing in Finally releases the file handle even when Write throws.
                writer.Close()
            End Try
        Catch ioEx As IOException
            MyMessageBox.Show(MessageResourceId.IOExceptionTheDiskIsReadOnly, _
                               MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch secex As System.Security.SecurityException
            MyMessageBox.Show(MessageResourceId.SecurityExceptionSave, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a name whose file-name part, compared case-insensitively, equals that of another
    ''' open method window, even when the folders differ. Untitled windows never match because
    ''' Path.GetFileName(Nothing) is Nothing.
    ''' </summary>
    Private Function IsSaveFileNameValid(ByVal saveFileName As String) As Boolean
        Dim fileNameToBeSaved_l As String = System.IO.Path.GetFileName(saveFileName)

        Dim methodFormArray_l As ArrayList = [Global].mainForm_gb.GetMethodForms()
        Dim methodForm_l As MethodForm
        For Each methodForm_l In methodFormArray_l
            If methodForm_l IsNot Me AndAlso _
               String.Compare(fileNameToBeSaved_l, System.IO.Path.GetFileName(methodForm_l.FileName), True) = 0 Then
                MyMessageBox.Show(OneParameterMessageResourceId.MethodSaveNameConflict, _
                                  methodForm_l.Title, _
                                  MessageBoxButtons.OK, _
                                  MessageBoxIcon.Exclamation)
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Shows the save dialog in a loop. A name conflict, a path that is too long or a failed write
    ''' goes back to the dialog, until a save succeeds (True) or the dialog is dismissed (False).
    ''' </summary>
    Public Function Ask4FileNameAndSaveMethod() As Boolean
        Try
            Dim fileDialog_l As New SaveFileDialog()
1:              With fileDialog_l
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = "blm"
                If _fileName IsNot Nothing Then
                    .FileName = _fileName
                End If
                .Filter = StringTable.GetString(StringTable.StringResourceId.MethodSaveFilter)
                .InitialDirectory = S200Settings.MDLDirectory
                .OverwritePrompt = True
                .Title = StringTable.GetString(StringTable.StringResourceId.MethodSaveAsTitle)
                If CloseableCommonDialog.ShowCommonDialog(Me, fileDialog_l) = DialogResult.OK Then
                    Dim fileInfo_l As New System.IO.FileInfo(.FileName)
                    ' The chosen folder is remembered as soon as the dialog returns OK, even when
                    ' the later checks or the write fail.
                    S200Settings.MDLDirectory = fileInfo_l.DirectoryName
                    If IsSaveFileNameValid(.FileName) Then
                        If S200.SharedModules.SaveFileDialogAPI.CheckFilePathLength(.FileName) Then
                            If SaveMethodAs(.FileName) Then
                                _methodTitle = S200Utils.GetFileTitle(.FileName)
                                Me.Text = _methodTitle
                                ' _fileName changes only after a successful write, so a failed
                                ' Save As leaves the window tied to its old file.
                                _fileName = .FileName
                                [Global].mainForm_gb.AddRecentFile(.FileName)
                                Return True
                            End If
                        Else
                            MyMessageBox.Show(OneParameterMessageResourceId.FilePathToLong, S200.SharedModules.SaveFileDialogAPI.ALLOWED_FILE_PATH_LENGHT, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                    ' Jumps back to the label and reuses the same dialog object, which still holds
                    ' the last chosen name.
                    GoTo 1
                End If
            End With
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Untitled methods go through the dialog; others overwrite their current file.
    ''' </summary>
    Public Function SaveMethod() As Boolean
        If _fileName Is Nothing Then
            Return Ask4FileNameAndSaveMethod()
        End If
        Return SaveMethodAs(_fileName)
    End Function

    ''' <summary>
    ''' Extends the selection back to the start of its first line and keeps its end. For "ab\ncd"
    ''' with start 4 and length 1, the line feed before 4 is at 2, so the selection becomes start 3,
    ''' length 2 ("cd").
    ''' </summary>
    Private Sub MakeFullLineSelection()
        Dim start As Integer = _methodTextBox.SelectionStart
        ' Leading white space of the selection, line breaks included, is skipped first, up to
        ' its last character. A selection that starts on the line break of one line therefore
        ' begins with the next line.
        While start < _methodTextBox.SelectionStart + _methodTextBox.SelectionLength - 1 AndAlso _
            Char.IsWhiteSpace(_methodTextBox.Text.Chars(start))
            start += 1
        End While
        ' Clamping keeps the index valid for empty text or a caret at the very end. Empty text
        ' gives -1 from Min, raised to 0, and LastIndexOf then returns -1, so lineStart is 0.
        Dim searchStart As Integer = System.Math.Max(0, System.Math.Min(start, _methodTextBox.Text.Length - 1))
        Dim lineStart As Integer = _methodTextBox.Text.LastIndexOf(ControlChars.Lf, searchStart) + 1
        Dim selLength As Integer = _methodTextBox.SelectionLength + _methodTextBox.SelectionStart - lineStart
        _methodTextBox.SelectionStart = lineStart
        _methodTextBox.SelectionLength = selLength
    End Sub

    '*****************************************************************
    'The following methods handle events:
    '*****************************************************************
    Private Sub _methodTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _methodTextBox.TextChanged
        Try
            ' Any text change counts as an edit, including text assigned by Adjust, Prerun or Run.
            _dirty = True
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Menu state is worked out when the Edit menu opens. If reading the clipboard fails, Paste
    ''' simply stays disabled.
    ''' </summary>
    Private Sub _editPopupMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _editPopupMenuItem.Click
        Try
            _undoMenuItem.Enabled = _methodTextBox.CanUndo AndAlso _methodTextBox.Enabled

            Dim enableEdit As Boolean = ((_methodTextBox.SelectedText <> "") AndAlso _methodTextBox.Enabled)
            _cutMenuItem.Enabled = enableEdit
            _copyMenuItem.Enabled = enableEdit
            _deleteMenuItem.Enabled = enableEdit
        Catch
        End Try
        Try
            Dim dataObject_l As IDataObject

            _pasteMenuItem.Enabled = False
            If _methodTextBox.Enabled Then
                dataObject_l = Clipboard.GetDataObject()
                If dataObject_l IsNot Nothing Then
                    _pasteMenuItem.Enabled = dataObject_l.GetDataPresent(DataFormats.Text)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub _undoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _undoMenuItem.Click
        Try
            If _methodTextBox.CanUndo Then
                _methodTextBox.Undo()
                ' A TextBox Undo undoes again on a second call; clearing the buffer makes Undo a
                ' single step.
                _methodTextBox.ClearUndo()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _cutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cutMenuItem.Click
        Try
            If _methodTextBox.SelectedText <> "" Then
                _methodTextBox.Cut()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _copyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _copyMenuItem.Click
        Try
            If _methodTextBox.SelectionLength > 0 Then
                _methodTextBox.Copy()
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _pasteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _pasteMenuItem.Click
        Try
            Dim dataObject_l As IDataObject = Clipboard.GetDataObject()
            If dataObject_l IsNot Nothing AndAlso dataObject_l.GetDataPresent(DataFormats.Text) Then
                _methodTextBox.Paste()
            End If
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub _deleteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deleteMenuItem.Click
        Try
            If _methodTextBox.SelectedText <> "" Then
                ' Assigning an empty string removes the selection without touching the clipboard,
                ' unlike Cut.
                _methodTextBox.SelectedText = ""
            End If
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both Adjust items; the sender chooses seconds or minutes.
    ''' </summary>
    Private Sub _adjustMethodMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _adjustMinutesMenuItem.Click, _adjustSecondsMenuItem.Click
        Try
            Dim methodText_l As String = Nothing
            Dim adjustSeconds As Boolean = (sender Is _adjustSecondsMenuItem)

            _methodTextBox.Enabled = False
            InstrumentManager.Instance.AdjustMethod(_methodTextBox.Text, adjustSeconds, _
                                                    methodText_l)
            ' The adjusted text replaces the editor only when AdjustMethod returns normally.
            ' Either way Finally re-enables the editor.
            _methodTextBox.Text = methodText_l
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            _methodTextBox.Enabled = True
        End Try
    End Sub

    Private Sub _findMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _findMenuItem.Click
        Try
            FindAndReplaceDialogBox.ShowFindDialogBox([Global].mainForm_gb, _methodTextBox)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _replaceMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _replaceMenuItem.Click
        Try
            FindAndReplaceDialogBox.ShowReplaceDialogBox([Global].mainForm_gb, _methodTextBox)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' With Multiline, ^ matches at every line start, so "!" is put before each selected line:
    ''' "a\nb" becomes "!a\n!b". The changed block is then selected again.
    ''' </summary>
    Private Sub _commentSelectionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _commentSelectionMenuItem.Click
        Try
            MakeFullLineSelection()
            Dim tmpSelectionStart As Integer = _methodTextBox.SelectionStart
            Dim tmpText As String = System.Text.RegularExpressions.Regex.Replace(_methodTextBox.SelectedText, "^(?<line>.*)", "!${line}", _
                System.Text.RegularExpressions.RegexOptions.Multiline)
            _methodTextBox.SelectedText = tmpText
            _methodTextBox.SelectionStart = tmpSelectionStart
            _methodTextBox.SelectionLength = tmpText.Length
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _uncommentSelectionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _uncommentSelectionMenuItem.Click
        Try
            MakeFullLineSelection()
            Dim tmpSelectionStart As Integer = _methodTextBox.SelectionStart
            ' Removes the first "!" after each line's leading white space and keeps the
            ' indentation, so "  !x" becomes "  x". Lines without "!" stay unchanged.
            Dim tmptext As String = System.Text.RegularExpressions.Regex.Replace(_methodTextBox.SelectedText, "^(?<prefix>\s*)!(?<line>.*)", "${prefix}${line}", _
                System.Text.RegularExpressions.RegexOptions.Multiline)
            _methodTextBox.SelectedText = tmptext
            _methodTextBox.SelectionStart = tmpSelectionStart
            _methodTextBox.SelectionLength = tmptext.Length
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _selectAllMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _selectAllMenuItem.Click
        Try
            _methodTextBox.SelectAll()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the method in order: rack base setup, syntax check, run data preparation, then start.
    ''' Cancelling the rack base setup opens the rack base dialog and abandons the run. A syntax
    ''' error replaces the text with the commented version and stops.
    ''' </summary>
    Private Sub _runMethodMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _runMethodMenuItem.Click
        ' Created before the Try; it is kept in _runData only once PrepareForRun succeeds.
        Dim runData_l As New RunDataManager(RunType.MDLMethod)
        Try
            Dim errorLine_l As Integer
            Dim syntaxError_l As Boolean
            Dim methodWithErrorComment_l As String = Nothing

            _methodTextBox.Enabled = False

            If Not [Global].controlSoftwareServices_gb.SetupRackBaseForRun(Me, _
                                InstrumentManager.Instance.InstrumentState.RackBase) Then
                ' Cancelled
                _rackBaseForPrerunMenuItem_Click(Nothing, Nothing)
                Return
            End If

            [Global].mainForm_gb.StatusBar.ShowStatus(StatusItem.Run, MainStatusMessages.TestingMethodBeforeRun)
            InstrumentManager.Instance.PrerunMethod(_methodTextBox.Text, syntaxError_l, errorLine_l, methodWithErrorComment_l)
            [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Run)

            If syntaxError_l Then
                ' MarkMethodError is called again after the message box so the caret and focus
                ' return to the marked line.
                _methodTextBox.Text = methodWithErrorComment_l
                MarkMethodError()
                MyMessageBox.Show(MessageResourceId.SyntaxErrorInMethod, _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MarkMethodError()
                Return
            End If

            If runData_l.PrepareForRun(Me) Then
                runData_l.AddMethod(Me.Title, _methodTextBox.Text)
                runData_l.GetDataModifier().SetEnvironmentVariable(Solrato.Data.DataManagementBase.EnvironmentVariableKeys.Method, "MDL Method")
                ' Both fields are set before StartMethod so that a RunReady raised by the run
                ' finds this form's run data and handler.
                _runData = runData_l
                _instrumentManager = InstrumentManager.Instance

                [Global].mainForm_gb.StatusBar.ShowStatus(StatusItem.Run, MainStatusMessages.RunMethod)
                InstrumentManager.Instance.StartMethod(_methodTextBox.Text, runData_l, 0, False)
                UsageLog.LogUsage("MDL-Method", LogClass.USAGE, LogType.COUNT)
            End If

        Catch ex As Solrato.S200.Control.InstrumentManagement.InstrumentManagerException
            ' Clearing the run fields means the window no longer counts as the running method.
            _runData = Nothing
            _instrumentManager = Nothing
            [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Run)
            Select Case ex.Type
                Case InstrumentManagerExceptionType.InstrumentNotReady
                    MyMessageBox.Show(MessageResourceId.InstrumentNotReady, _
                                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case InstrumentManagerExceptionType.InstrumentBusy
                    MyMessageBox.Show(MessageResourceId.InstrumentBusy, _
                                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case InstrumentManagerExceptionType.SyntaxErrorInMethod
                    MyMessageBox.Show(MessageResourceId.SyntaxErrorInMethod, _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Else
                    ExceptionDialogBox.ShowDialog(Me, ex)
            End Select
        Catch ex As Exception
            _runData = Nothing
            _instrumentManager = Nothing
            [Global].mainForm_gb.StatusBar.HideStatus(StatusItem.Run)
            MessageBox.Show(ex.ToString())
            MessageBox.Show(ex.StackTrace.ToString())
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            ' During a started run the editor stays disabled; UpdateUserInterface re-enables it
            ' when the state falls back to Idle.
            If InstrumentManager.Instance.InstrumentState.MethodState <= MethodState.Idle Then
                _methodTextBox.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks the syntax without running. The text is always replaced by what PrerunMethod returns.
    ''' When there is no error, MethodParser estimates time and buffer use for buffers A to D and
    ''' shows them in a message box.
    ''' </summary>
    Private Sub _prerunMethodMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _prerunMethodMenuItem.Click
        Dim errorLine As Integer
        Dim methodWithErrorComment As String = Nothing
        Dim syntaxError As Boolean

        Try
            _methodTextBox.Enabled = False
            InstrumentManager.Instance.PrerunMethod(_methodTextBox.Text, syntaxError, errorLine, methodWithErrorComment)
            _methodTextBox.Text = methodWithErrorComment

            If syntaxError Then
                MarkMethodError()
                MyMessageBox.Show(MessageResourceId.SyntaxErrorInMethod, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MarkMethodError()
            Else
                Using parser As New MethodParser

                    parser.ParseMethod(_methodTextBox.Text)

                    MessageBox.Show("Time:" & parser.TimeConsumption & vbCrLf & _
                                     "Buffer A:" & parser.BufferConsumption("A") & vbCrLf & _
                                     "Buffer B:" & parser.BufferConsumption("B") & vbCrLf & _
                                     "Buffer C:" & parser.BufferConsumption("C") & vbCrLf & _
                                     "Buffer D:" & parser.BufferConsumption("D"), "Calculated Time and Buffers")
                End Using
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            _methodTextBox.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Hiding first keeps this closing window out of the count in ArrangeWindows.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            Me.Visible = False
            ArrangeWindows(False)
            MyBase.OnClosed(e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _saveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveMenuItem.Click
        Try
            SaveMethod()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _saveAsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _saveAsMenuItem.Click
        Try
            Ask4FileNameAndSaveMethod()
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _rackBaseForPrerunMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _rackBaseForPrerunMenuItem.Click
        Try
            RackBaseDialogBox.DoModal()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _closeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeMenuItem.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called when the run started here finishes. Results are saved in their own Try so a save
    ''' failure does not stop the cleanup. The data file is closed unless the main form has a result
    ''' file open, then the run state is cleared. The notice appears only when no dialog is above
    ''' the main form.
    ''' </summary>
    Private Sub _instrumentManager_RunReady(ByVal sender As Object, ByVal e As RunReadyEventArgs) Handles _instrumentManager.RunReady
        Try
            Try
                If (Not _runData Is Nothing) Then
                    _runData.SaveAfterRun(True)
                End If
            Catch ex As Exception
                ExceptionDialogBox.ShowDialog(Me, ex)
            End Try

            If [Global].mainForm_gb.GetResultFile() Is Nothing AndAlso _runData IsNot Nothing Then
                _runData.CloseFile()
            End If
            _runData = Nothing

            ' Showing a disposed form would throw, so the window is made visible only while it is
            ' not disposed.
            If Not _disposed Then
                Me.Visible = True
            End If

            _instrumentManager = Nothing
            If Solrato.Windows.Forms.DialogBoxManager.Instance.GetTopForm() Is [Global].mainForm_gb Then 'There is no dialog box above the form
                MyMessageBox.Show(MessageResourceId.MDLMethodReady, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Schedule.CheckForScheduledReminders()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _instrumentManager_CleanWorkSpace(ByVal sender As Object, ByVal e As Solrato.S200.Control.InstrumentManagement.CleanWorkSpaceEventArgs) Handles _instrumentManager.CleanWorkSpace
        Try
            ' A refusal by the main form's CleanWorkSpace cancels the request from the instrument
            ' manager.
            If Not [Global].mainForm_gb.CleanWorkSpace(True) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    '*****************************************************************
    'Override methods:
    '*****************************************************************
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancel is reset before the base raises Closing, so only this call's handlers and
        ' QuerySave decide.
        e.Cancel = False
        MyBase.OnClosing(e)

        If Not e.Cancel Then
            If Not _closeWithoutQuestions And Not e.Cancel Then
                If Not QuerySave() Then
                    e.Cancel = True
                End If

            End If
            If Not e.Cancel Then
                ' While this window's run is active, the caption, file, text and dirty flag are
                ' stored so that ShowRestoredMethod can rebuild the window.
                If _runData IsNot Nothing Then
                    _runData.SaveMDLMethodSoItCanRestored(Text, _fileName, _methodTextBox.Text, _dirty)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A window opened minimized, as ShowRestoredMethod does when another child is active, is
    ''' maximized once the user activates it.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        Try
            MyBase.OnActivated(e)
            If (Me.WindowState = FormWindowState.Minimized) Then
                Me.WindowState = FormWindowState.Maximized
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub


    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        Try
            ' The find and replace dialog works on this form's text box, so it is closed when the
            ' form loses activation.
            FindAndReplaceDialogBox.CloseDialogBox()
            MyBase.OnDeactivate(e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
