' Shows an exception to the user in a modal dialog sized to fit its text, and builds a plain-text
' report of it that can be copied to the clipboard or saved to a file. The shared ShowDialog
' writes a full dump of the exception chain to the log and calls Initialize on a new instance,
' which sets up the buttons and text box. It then picks a visible owner for the dialog, or shows
' the dialog in the taskbar with no owner. Initialize stores the exception and a timestamp that
' GetReport and the save handler read later, so it must run before either of them.
' GetExceptionDescription and AddSolratoExceptionArguments format one exception at a time for the
' log, the dialog text and the report.
Imports System.Text
Imports Solrato.Windows.Forms
Imports Solrato.S200.SharedModules

Imports Solrato.ExceptionManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.LogManagement

Public Class ExceptionDialogBox
    Inherits CloseableBaseForm

    ''' <summary>
    ''' One logger shared by all instances, named after the declaring type found through reflection;
    ''' both ShowDialog and LogException write their Fatal entries here.
    ''' </summary>
    Private Shared _log_st As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType)


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The designer's image is replaced at construction with the system error icon, converted
        ' to a bitmap.
        _iconPictureBox.Image = System.Drawing.SystemIcons.Error.ToBitmap

    End Sub

    ''' <summary>
    ''' Builds the log text: the outer exception's ToString and arguments, then each inner exception
    ''' in turn under a numbered separator, so a chain of three exceptions gets the headers
    ''' "---Inner exception 1---" and "---Inner exception 2---".
    ''' </summary>
    Private Shared Function FullExceptionDump( _
        ByVal ex As Exception) As String

        Dim builder As StringBuilder = _
            New StringBuilder(1024) 'Give initial length.

        builder.Append(ex.ToString())
        AddSolratoExceptionArguments(ex, builder)

        ' ex is ByVal, so reassigning it walks the chain without changing the caller's reference;
        ' the loop ends at the first Nothing.
        ex = ex.InnerException
        Dim exNumber As Integer = 1
        Do While ex IsNot Nothing
            ' Separators here use a bare carriage return, not CrLf.
            builder.Append(ControlChars.Cr)
            builder.Append("---Inner exception ")
            builder.Append(exNumber.ToString())
            builder.Append("---")
            builder.Append(ControlChars.Cr)
            builder.Append(ex.ToString())
            AddSolratoExceptionArguments(ex, builder)

            exNumber += 1
            ex = ex.InnerException
        Loop

        Return builder.ToString

    End Function

    ''' <summary>
    ''' The fatal log entry is written first, so the exception is recorded even when Initialize
    ''' returns False and no dialog is shown.
    ''' </summary>
    Public Overloads Shared Sub ShowDialog(ByVal owner As Form, ByVal ex As Exception)
        Dim dialog As New ExceptionDialogBox()

        _log_st.Fatal(FullExceptionDump(ex))

        If System.Diagnostics.Debugger.IsAttached Then
            If _log_st.IsFatalEnabled Then
            End If
        End If

        ' False from Initialize means the exception has already been shown in a message box, so
        ' both display paths are skipped and only Dispose runs.
        If dialog.Initialize(owner, ex) Then

            'Don't allow to display a dialog on an invisible form.
            If owner IsNot Nothing Then

                ' An MDI child is swapped for mainForm_gb so that the dialog is owned by a
                ' top-level form.
                If owner.IsMdiChild Then
                    owner = mainForm_gb
                End If

                ' When the owner is the AboutDialogBox, the splash screen is hidden and the owner
                ' cleared, so the dialog is shown through the ownerless path below.
                If TypeOf (owner) Is AboutDialogBox Then
                    AboutDialogBox.HideSplashScreen()
                    owner = Nothing
                ElseIf owner.Visible Then
                    ' Abort can only come from the Break button, which is visible only while a
                    ' debugger is attached, so Debugger.Break stops in that debugger.
                    If _
                        dialog.ShowDialog(owner) = _
                        System.Windows.Forms.DialogResult.Abort Then

                        System.Diagnostics.Debugger.Break()

                    End If

                    'Bring owner on top.
                    Try
                        ' The owner is reactivated only when the application still has an active
                        ' form; any failure is ignored because the exception has already been
                        ' shown.
                        If Form.ActiveForm IsNot Nothing Then
                            owner.Activate()
                        End If
                    Catch
                    End Try


                Else
                    ' An invisible owner is cleared so that the ownerless path below shows the
                    ' dialog instead.
                    owner = Nothing
                End If
            End If

            If owner Is Nothing Then
                ' With no owner, showing the dialog in the taskbar keeps the modal window
                ' reachable.
                dialog.ShowInTaskbar = True

                If _
                    dialog.ShowDialog() = _
                    System.Windows.Forms.DialogResult.Abort Then

                    System.Diagnostics.Debugger.Break()

                End If
            End If

        End If

        ' Disposal happens on every path, including when Initialize returned False and the dialog
        ' was never shown.
        dialog.Dispose()

    End Sub

    Public Overloads Shared Sub ShowDialog(ByVal ex As Exception)
        ' The owner is the top form reported by DialogBoxManager.
        ShowDialog(DialogBoxManager.Instance.GetTopForm(), ex)
    End Sub

    Public Shared Sub LogException(ByVal ex As Exception)
        ' Logs without showing anything; because fullDump is False, an InstrumentException logs
        ' only its exit code description.
        _log_st.Fatal(GetExceptionDescription(ex, False))
    End Sub

    ''' <summary>
    ''' For an InstrumentException with fullDump False, only the exit code description is returned.
    ''' With fullDump True, that description and a blank line come before ToString and the
    ''' arguments. Every other exception gets ToString, a line feed and any arguments, whatever the
    ''' value of fullDump.
    ''' </summary>
    Private Shared Function GetExceptionDescription( _
        ByVal ex As Exception, _
        ByVal fullDump As Boolean) As String

        Dim explanation As New StringBuilder()

        'Check if InstrumentException. Then GetExitCodeExplanation.
        'If no full dump is requested only the explanation is returned.
        If TypeOf (ex) Is InstrumentException Then
            explanation.Append(CType(ex, InstrumentException).GetExitCodeDescription())
            If Not fullDump Then
                Return explanation.ToString
            End If
            explanation.Append(ControlChars.Lf)
            explanation.Append(ControlChars.Lf)
        End If

        explanation.Append(ex.ToString())
        explanation.Append(ControlChars.Lf)

        AddSolratoExceptionArguments(ex, explanation)


        Return explanation.ToString
    End Function

    ''' <summary>
    ''' Returns False only for an InstrumentException that has a software-defined explanation, which
    ''' is shown in a message box instead. Otherwise it returns True, even after the catch has shown
    ''' a fallback message box.
    ''' </summary>
    Public Function Initialize( _
        ByVal parent As Form, _
        ByVal exception As Exception) _
        As Boolean

        Dim clientSize_arg As New Size()

        Try
            ' Set before anything that can fail, because GetReport and the save file name read
            ' these two fields.
            _timestamp = DateTime.Now
            _exception = exception
            Dim verticalScrollBarShown, horizontalScrollBarShown As Boolean

            'The button labeled break is only shown if a debugger is
            'attached. Otherwise the remaining buttons are moved left.

            If System.Diagnostics.Debugger.IsAttached Then
                _breakButton.Visible = True
            Else
                _breakButton.Visible = False
                With _buttonsPanel
                    ' The shrink is computed before _saveButton moves; afterwards its Left would
                    ' equal _breakButton.Left and the difference would be zero. It removes one
                    ' button slot, the gap between the break and save buttons.
                    .Width -= _saveButton.Left - _breakButton.Left
                End With
                ' Each button takes its left neighbour's position, and each assignment reads a
                ' Left value before that value is overwritten.
                _closeButton.Left = _copyButton.Left
                _copyButton.Left = _saveButton.Left
                _saveButton.Left = _breakButton.Left
            End If

            Dim exceptionBuilder As New System.Text.StringBuilder()
            ' The dialog uses the short description, so an InstrumentException shows only its exit
            ' code description here.
            exceptionBuilder.Append(GetExceptionDescription(exception, False))
            exceptionBuilder.Append(ControlChars.Lf)

            'For some reason on "XP" we need to fix the end of lines
            'explicitly.
            exceptionBuilder.Replace(ControlChars.CrLf, ControlChars.Lf)
            ' CrLf is first collapsed to Lf so that this second pass cannot turn it into Cr Cr Lf;
            ' every line end then becomes CrLf, which a multiline TextBox needs. Bare carriage
            ' returns are left unchanged.
            exceptionBuilder.Replace(ControlChars.Lf, ControlChars.CrLf)

            Dim exceptionText As String = exceptionBuilder.ToString()

            If TypeOf (exception) Is InstrumentException Then

                Dim instrumentEx As InstrumentException = _
                    CType(exception, InstrumentException)

                ' The software-defined explanation replaces the dialog completely; returning False
                ' makes ShowDialog skip showing this instance.
                If instrumentEx.HasSoftwareDefinedExplanation Then

                    MessageDialogBox.MessageBox( _
                        parent, _
                        instrumentEx.GetSoftwareDefinedExplanation(), _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)

                    Return False
                End If

                ' The window title comes from the exit code, and the hidden headline's space is
                ' given to the text box by moving the box up to the headline's location.
                Me.Text = instrumentEx.GetExitCodeTitle()

                'No headline is available.
                _headlineLabel.Visible = False

                _exceptionTextBox.Location = _headlineLabel.Location

            End If

            ' The form's Graphics measures the whole text in the text box font; NoClip keeps the
            ' measurement from being limited by any layout rectangle.
            Dim graphics_loc As Graphics = Me.CreateGraphics
            Dim stringFormat_loc As New StringFormat(StringFormatFlags.NoClip)

            'Try to fullfill the initial layout assumption of the default font.
            'A custom font might not fit exept if the layout can be adjusted by width.
            'This layout might be exciding the screen size. II.e. the dialog window is
            'reduced to occupy 4/5 of 2 "_buttonPanels" and maximum 4/5 of the 
            'screen. If this is not enough scroll bars are introduced.
            Dim maxSize_loc As New SizeF(System.Math.Min(_buttonsPanel.Width * 2, SystemInformation.WorkingArea.Width) * 4 / 5, _
                SystemInformation.WorkingArea.Height * 4 / 5)

            ' For example, a 400-pixel button panel on a 1280 by 1024 working area gives
            ' maxSize_loc = min(800, 1280) * 4/5 = 640 wide and 1024 * 4/5 = 819.2 high; the
            ' measured size is compared with that.
            Dim size_loc As SizeF = _
                graphics_loc.MeasureString(exceptionText, _exceptionTextBox.Font, _exceptionTextBox.Location, stringFormat_loc)

            ' Text wider than maxSize_loc needs a horizontal scroll bar, and text that is too tall
            ' a vertical one.
            horizontalScrollBarShown = size_loc.Width > maxSize_loc.Width
            verticalScrollBarShown = size_loc.Height > maxSize_loc.Height
            If horizontalScrollBarShown And Not verticalScrollBarShown Then
                ' A horizontal bar takes up height, so text that fits by less than the bar's
                ' height still needs a vertical bar; with a limit of 819.2 and a 17-pixel bar,
                ' text 810 high now gets one.
                verticalScrollBarShown = size_loc.Height > maxSize_loc.Height - SystemInformation.HorizontalScrollBarHeight
            End If
            If verticalScrollBarShown And Not horizontalScrollBarShown Then
                ' The same check for width; if the line above has just turned on the vertical bar,
                ' this one is skipped because the horizontal bar is already on.
                horizontalScrollBarShown = size_loc.Width > maxSize_loc.Width - SystemInformation.VerticalScrollBarWidth
            End If

            _exceptionTextBox.Left = _headlineLabel.Left
            'if scrollbar from other dimension is shown then adjust the other size

            If verticalScrollBarShown Then
                ' The width is the capped text width plus a margin: two scroll bar widths when a
                ' vertical bar is shown, one otherwise, plus six 3D border widths. For example,
                ' 500 + 17 * 2 + 2 * 6 = 546.
                _exceptionTextBox.Width = _
                    System.Math.Min(size_loc.Width, maxSize_loc.Width) _
                    + SystemInformation.VerticalScrollBarWidth * 2 _
                    + SystemInformation.Border3DSize.Width * 6
            Else
                _exceptionTextBox.Width = _
                    System.Math.Min(size_loc.Width, maxSize_loc.Width) _
                    + SystemInformation.VerticalScrollBarWidth _
                    + SystemInformation.Border3DSize.Width * 6
            End If

            If horizontalScrollBarShown Then
                _exceptionTextBox.Height = _
                System.Math.Min(size_loc.Height, maxSize_loc.Height) _
                + SystemInformation.HorizontalScrollBarHeight * 2 _
                + SystemInformation.Border3DSize.Height * 6
            Else
                ' Without a horizontal bar, the height margin is one vertical scroll bar width
                ' plus six 3D border heights.
                _exceptionTextBox.Height = _
                System.Math.Min(size_loc.Height, maxSize_loc.Height) _
                + SystemInformation.VerticalScrollBarWidth _
                + SystemInformation.Border3DSize.Height * 6
            End If

            _exceptionTextBox.Text = exceptionText
            ' Puts the caret at the start with nothing selected.
            _exceptionTextBox.Select(0, 0)

            'Adjust form size (client area)
            graphics_loc.Dispose()

            ' The client width is the larger of two values: the text box's right edge plus a right
            ' margin equal to the icon's left offset, or the button panel's width. The height
            ' stacks the text box bottom and the panel.
            clientSize_arg. _
                Width = System.Math.Max(_exceptionTextBox.Left + _exceptionTextBox.Width + _iconPictureBox.Left, _buttonsPanel.Width)

            clientSize_arg. _
                Height = _exceptionTextBox.Top + _exceptionTextBox.Height + _buttonsPanel.Height

            Me.ClientSize = clientSize_arg

            ' Pins the button panel to the bottom-right corner of the resized client area.
            _buttonsPanel.Left = clientSize_arg.Width - _buttonsPanel.Width
            _buttonsPanel.Top = clientSize_arg.Height - _buttonsPanel.Height

            If horizontalScrollBarShown AndAlso verticalScrollBarShown Then
                _exceptionTextBox.ScrollBars = ScrollBars.Both
            ElseIf horizontalScrollBarShown Then
                _exceptionTextBox.ScrollBars = ScrollBars.Horizontal
            ElseIf verticalScrollBarShown Then
                _exceptionTextBox.ScrollBars = ScrollBars.Vertical
            Else
                _exceptionTextBox.ScrollBars = ScrollBars.None
            End If

            'NOTE: Disable the Copy button if this is not the main thread.
            'This is a crude way of avoiding crash, but not hang, on the
            'WorkerThread when an exception is generated and played-with.
            _copyButton.Enabled = (mainThreadId_gb = System.Threading.Thread.CurrentThread.ManagedThreadId)

        Catch excp As Exception
            'Last resort. Almost nothing should generate a new 
            'exception other than to weird conversions etc.
            MessageBox.Show( _
                _headlineLabel.Text + ControlChars.CrLf + excp.ToString(), _
                "Solrato S200", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)

        End Try

        ' Also reached after the catch, so ShowDialog still shows the dialog with whatever layout
        ' was completed.
        Return True

    End Function

    ''' <summary>
    ''' A non-SolratoException fails the CType cast and ends up in the empty Catch, so nothing is
    ''' appended. Otherwise, a non-empty argument list is written under an "  Arguments:" line, one
    ''' argument per CrLf-terminated line indented four spaces.
    ''' </summary>
    Private Shared Sub AddSolratoExceptionArguments( _
        ByVal ex As Exception, _
        ByVal builder As StringBuilder)

        Try
            Dim solratoEx As SolratoException = CType(ex, SolratoException)
            If solratoEx.Arguments.Length > 0 Then

                builder.Append(ControlChars.CrLf)
                builder.Append("  Arguments:")
                builder.Append(ControlChars.CrLf)
                Dim arg As String
                For Each arg In solratoEx.Arguments

                    builder.Append("    ")
                    builder.Append(arg)
                    builder.Append(ControlChars.CrLf)

                Next

            End If

        Catch

            'Ignore. The exception object is not a SolratoException.

        End Try

    End Sub

    ''' <summary>
    ''' Set by Initialize; read by GetReport and by the default file name in the save handler.
    ''' </summary>
    Private _exception As Exception
    Private _timestamp As DateTime

    ''' <summary>
    ''' Builds the report: software and version, an optional GxP line, any updates, then timestamp,
    ''' machine, instrument, user, OS, runtime and thread. After a blank line come the full
    ''' descriptions of the exception and of each inner exception numbered from 1, and, for an outer
    ''' SolratoException, ExceptionManager's detailed message under an 80-dash rule.
    ''' </summary>
    Public Function GetReport() As String

        Dim builder As New StringBuilder(512)

        builder.Append("Software: ")
        builder.Append("Solrato S200 Control Software")
        builder.Append(ControlChars.CrLf)
        builder.Append("Version: ")
        builder.Append(applicationVersion_gb)
        builder.Append(ControlChars.CrLf)

        If InstalledAddonPackages.GxpPackagedInstalled Then
            builder.Append("  GxP Module")
            builder.Append(ControlChars.CrLf)
        End If

        Dim updateItem_loc As SoftwareUpdates.UpdateItem
        If SoftwareUpdates.IsAvailable Then
            builder.Append("Updates:")
            builder.Append(ControlChars.CrLf)
            For Each updateItem_loc In SoftwareUpdates.Updates
                builder.Append(updateItem_loc.Description)
                builder.Append(ControlChars.CrLf)
            Next
        End If

        builder.Append("Timestamp: ")
        ' Two spaces separate the date from the time in this format.
        builder.Append(_timestamp.ToString("dd-MMM-yyyy  HH:mm:ss"))
        builder.Append(ControlChars.CrLf)
        builder.Append("Computer Name: ")
        builder.Append(System.Environment.MachineName)
        builder.Append(ControlChars.CrLf)
        builder.Append("Instrument Id: ")
        ' The instrument id is read when the report is built, not when the exception occurred.
        builder.Append(InstrumentManager.Instance.InstrumentConfiguration.InstrumentId.ToString())
        builder.Append(ControlChars.CrLf)
        builder.Append("User: ")
        builder.Append(System.Environment.UserName)
        builder.Append(ControlChars.CrLf)
        builder.Append("OS: ")
        builder.Append(System.Environment.OSVersion.ToString)
        builder.Append(ControlChars.CrLf)
        builder.Append("Common Language Runtime version: ")
        builder.Append(System.Environment.Version.ToString)
        builder.Append(ControlChars.CrLf)
        ' The same thread test that enables or disables the Copy button in Initialize.
        If mainThreadId_gb <> System.Threading.Thread.CurrentThread.ManagedThreadId Then
            builder.Append("Thread: Worker")
        Else
            builder.Append("Thread: Main")
        End If
        builder.Append(ControlChars.CrLf)
        builder.Append(ControlChars.CrLf)

        builder.Append("Exception: ")
        builder.Append(ControlChars.CrLf)

        builder.Append(GetExceptionDescription(_exception, True))

        builder.Append(ControlChars.CrLf)

        Dim innerException As Exception = _exception.InnerException
        Dim innerNumber As Integer = 1
        Do While innerException IsNot Nothing
            builder.Append("Inner Exception ")
            builder.Append(innerNumber.ToString)
            builder.Append(":"c)
            builder.Append(ControlChars.CrLf)
            builder.Append(GetExceptionDescription(innerException, True))
            builder.Append(ControlChars.CrLf)

            innerNumber += 1
            innerException = innerException.InnerException
        Loop

        ' Only the outermost exception is checked for this extra section.
        If TypeOf (_exception) Is SolratoException Then
            builder.Append(ControlChars.CrLf)
            builder.Append("Solrato Exception Information: ")
            builder.Append(ControlChars.CrLf)
            builder.Append("-"c, 80)
            builder.Append(ControlChars.CrLf)
            builder.Append(ExceptionManager.Instance.GetDetailedMessage(_exception))
            builder.Append(ControlChars.CrLf)
        End If

        Return builder.ToString()

    End Function

    Private Sub _breakButton_Click( _
        ByVal sender As Object, _
        ByVal e As EventArgs) _
        Handles _breakButton.Click

        Try
            ' Abort makes ShowDialog call Debugger.Break once the modal loop returns.
            DialogResult = System.Windows.Forms.DialogResult.Abort
            Me.Close()

        Catch excp As Exception

            ' A failure while closing is reported through ExceptionManager's dialog, owned by this
            ' form.
            ExceptionManager.Instance. _
                ShowDialog(Me, excp)

        End Try

    End Sub

    Private Sub _closeButton_Click( _
        ByVal sender As Object, _
        ByVal e As EventArgs) _
        Handles _closeButton.Click

        Try
            ' Cancel is the plain close result, with no debugger action.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch excp As Exception

            ExceptionManager.Instance. _
                ShowDialog(Me, excp)

        End Try

    End Sub

    Private Sub _copyButton_Click( _
        ByVal sender As Object, _
        ByVal e As EventArgs) _
        Handles _copyButton.Click

        Try
            ' The report is built at click time; any failure, such as a busy clipboard, gives only
            ' a beep.
            Clipboard.SetDataObject(GetReport())

        Catch

            Beep()

        End Try

    End Sub

    ''' <summary>
    ''' CreateText replaces an existing file. A failure shows a message naming the file but is not
    ''' rethrown, so the caller still goes on to OpenReport.
    ''' </summary>
    Private Sub SaveReport(ByVal fileName As String)

        Try
            Using streamWriter As System.IO.StreamWriter = _
                System.IO.File.CreateText(fileName)

                streamWriter.Write(GetReport())

                streamWriter.Close()
            End Using

        Catch excp As Exception

            MyMessageBox.Show( _
                OneParameterMessageResourceId.FailedToSaveExceptionAs, _
                fileName, _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation)

        End Try

    End Sub


    ''' <summary>
    ''' Shared across instances. It starts at the user's personal folder and is updated to the last
    ''' folder saved to, so later saves in the same process start there.
    ''' </summary>
    Private Shared _saveDirectory_st As String = _
        System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    ''' <summary>
    ''' Starts Notepad through the shell with the file as its argument. ErrorDialog, parented to
    ''' this form, lets the system report a failed start. WaitForInputIdle waits at most 3000 ms;
    ''' any exception gives only a beep.
    ''' </summary>
    Private Sub OpenReport(ByVal fileName As String)

        Try
            Dim process As New Process
            With process.StartInfo
                .ErrorDialog = True
                .ErrorDialogParentHandle = Me.Handle
                .UseShellExecute = True
                .FileName = "Notepad.exe"
                .Arguments = fileName

                process.Start()
                process.WaitForInputIdle(3000)
            End With

        Catch excp As Exception

            Beep()

        End Try

    End Sub

    ''' <summary>
    ''' The default name has no colons because Windows file names cannot contain them, which is why
    ''' the time format differs from the report's. Cancelling the common dialog returns without
    ''' saving.
    ''' </summary>
    Private Sub _saveButton_Click( _
        ByVal sender As Object, _
        ByVal e As EventArgs) _
        Handles _saveButton.Click

        Try

            Dim saveFileDialog_loc As New SaveFileDialog()

            With saveFileDialog_loc

                .AddExtension = True

                .CheckPathExists = True

                .DefaultExt = "txt"

                .FileName = _
                    "Exception " + _
                    _timestamp.ToString("dd-MMM-yyyy HHmmss") & ".txt"


                .Filter = _
                    StringTable.GetString( _
                        StringTable.StringResourceId.ExceptionSaveFilter)

                .InitialDirectory = _saveDirectory_st

                .OverwritePrompt = True

                .Title = _
                    StringTable.GetString( _
                        StringTable.StringResourceId.ExceptionSaveAsTitle)

            End With


            '   Show and open File dialog
            If CloseableCommonDialog.ShowCommonDialog(Me, saveFileDialog_loc) <> DialogResult.OK Then Return

            ' The folder is remembered before saving, so it is kept even if SaveReport fails.
            _saveDirectory_st = System.IO.Path.GetDirectoryName(saveFileDialog_loc.FileName)

            SaveReport(saveFileDialog_loc.FileName)
            OpenReport(saveFileDialog_loc.FileName)

        Catch excp As Exception

            ' Any failure here is shown in a nested instance of this same dialog, owned by this
            ' one.
            ExceptionDialogBox.ShowDialog(Me, excp)

        End Try

    End Sub

End Class
