' Lets the user choose a sample rack and a reagent rack for the instrument's rack base, showing
' them on a rack tray drawing with a combo box over each rack. DoModal builds the dialog and
' InitializeDialog lays it out, fills both lists from the configuration's supported racks behind a
' "none" placeholder and preselects the racks in the current prerun rack base. Each combo
' selection is pushed to the tray as it changes. OK builds a RackBase from both selections; when
' the instrument is online it is checked, the user may be asked to eject and fix the rack, and
' then it is downloaded, otherwise it is stored as the prerun rack base.
Option Strict On
Option Explicit On

Imports Solrato.Windows.Forms.RackTray
Imports Solrato.S200.Control.InstrumentManagement

Partial Public Class RackBaseDialogBox

    ''' <summary>
    ''' Using disposes the dialog after ShowDialog returns, whichever DialogResult closed it.
    ''' </summary>
    Public Shared Sub DoModal()
        Using dlg As New RackBaseDialogBox
            dlg.InitializeDialog()
            dlg.ShowDialog(mainForm_gb)
        End Using
    End Sub 'DoModal

    Private Sub InitializeDialog()
        Dim currentConfiguration As InstrumentConfiguration = InstrumentManager.Instance.InstrumentConfiguration
        Dim currentState As InstrumentState = InstrumentManager.Instance.InstrumentState

        ' set up the rack tray:
        _rackTray.RackTrayType = RackTrayTypes.NoReagentStation
        ' Tray type, title heights and size are set before GetObjectRectangle and GetUsedSize are
        ' queried below, since those values come from the tray's layout.
        _rackTray.ReservedReagentRackTitleHeight = _reagentRackComboBox.Height
        _rackTray.ReservedSampleRackTitleHeight = _sampleRackComboBox.Height
        _rackTray.Location = New Point(0, 0)
        _rackTray.Size = Me.ClientSize

        '  set up the reagent rack combo box to the position of the tray's reagent rack:
        Dim rect As Rectangle = _rackTray.GetObjectRectangle(RackObjectIds.ReagentRack)
        _reagentRackComboBox.Location = rect.Location
        _reagentRackComboBox.Size = rect.Size

        '  set up the sample rack combo box to the position of the tray's sample rack:
        rect = _rackTray.GetObjectRectangle(RackObjectIds.SampleRack)
        _sampleRackComboBox.Location = rect.Location
        _sampleRackComboBox.Size = rect.Size

        ' set up the button panel
        Dim usedSize As Size = _rackTray.GetUsedSize()
        ' The button panel sits just right of the used tray area; the form is then sized as its
        ' border overhead (Size minus ClientSize) plus that area, e.g. 16 px overhead, 500 px used
        ' width and a 120 px panel give a width of 636.
        _buttonPanel.Location = New Point(usedSize.Width, 0)

        ' change the size of the dialog to fit the size of the rack tray:
        Me.Size = New Size(Me.Size.Width - Me.ClientSize.Width + usedSize.Width + _buttonPanel.Width, _
                           Me.Size.Height - Me.ClientSize.Height + usedSize.Height)

        ' enable the user interface
        EnableUserInterface(True)

        ' Ejecting is only offered while the instrument is online.
        _ejectRackButton.Visible = InstrumentManager.Instance.InstrumentState.InstrumentOnline

        ' get the string table entries for the racks
        Dim noneString As String = StringTable.GetString(StringTable.StringResourceId.None_NameOfNoRackSelected)
        Dim sampleRack As Rack = Nothing
        Dim reagentRack As Rack = Nothing

        ' Each combo gets its own placeholder Rack of the matching type, displayed as the "none"
        ' string and selected first, so a selection exists even when no supported rack matches.
        Dim dummyRack As New Rack(RackType.Reagent)
        dummyRack.ToStringValue = noneString

        _reagentRackComboBox.Items.Clear()
        _reagentRackComboBox.Items.Add(dummyRack)
        _reagentRackComboBox.SelectedItem = dummyRack

        dummyRack = New Rack(RackType.Sample)
        dummyRack.ToStringValue = noneString

        _sampleRackComboBox.Items.Clear()
        _sampleRackComboBox.Items.Add(dummyRack)
        _sampleRackComboBox.SelectedItem = dummyRack

        ' Racks match the prerun rack base by ShortName, ignoring case; SampleAndReagent and
        ' Sample racks compare with position R1, Reagent racks with R2, and a later match replaces
        ' an earlier one.
        For Each supportedRack As Rack In currentConfiguration.SupportedRacks
            Select Case supportedRack.RackType
                Case RackType.SampleAndReagent
                    _reagentRackComboBox.Items.Add(supportedRack)
                    If String.Compare(supportedRack.ShortName, currentState.RackBaseForPrerun.Rack(RackBase.RackPositionId.R1).ShortName, True) = 0 Then
                        reagentRack = supportedRack
                    End If

                Case RackType.Reagent
                    _reagentRackComboBox.Items.Add(supportedRack)
                    If String.Compare(supportedRack.ShortName, currentState.RackBaseForPrerun.Rack(RackBase.RackPositionId.R2).ShortName, True) = 0 Then
                        reagentRack = supportedRack
                    End If

                Case RackType.Sample
                    _sampleRackComboBox.Items.Add(supportedRack)
                    If String.Compare(supportedRack.ShortName, currentState.RackBaseForPrerun.Rack(RackBase.RackPositionId.R1).ShortName, True) = 0 Then
                        sampleRack = supportedRack
                    End If

            End Select

        Next

        ' Unmatched positions are passed as Nothing.
        _rackTray.SetRacks(sampleRack, reagentRack)

        ' The combo is moved off the placeholder only when the tray holds a rack of the same
        ' ShortName; setting SelectedItem also raises SelectedIndexChanged, which sets the tray
        ' rack again.
        If Not sampleRack Is Nothing Then
            If sampleRack.ShortName = _rackTray.SampleRack.ShortName Then
                _sampleRackComboBox.SelectedItem = sampleRack
            End If
        End If

        If Not reagentRack Is Nothing Then
            If reagentRack.ShortName = _rackTray.ReagentRack.ShortName Then
                _reagentRackComboBox.SelectedItem = reagentRack
            End If
        End If

    End Sub 'InitializeDialog

    ''' <summary>
    ''' Turned off while OK or eject work runs so a second action can't start, and turned back on in
    ''' each handler's Finally.
    ''' </summary>
    Private Sub EnableUserInterface(ByVal enabled As Boolean)

        _okButton.Enabled = enabled
        _cancelButton.Enabled = enabled
        _ejectRackButton.Enabled = enabled
        _reagentRackComboBox.Enabled = enabled
        _sampleRackComboBox.Enabled = enabled

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Support Functions --------------------------------------------------------------------

    Private Sub _okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _okButton.Click
        Try
            EnableUserInterface(False)

            ' set up the rack base according to the selection
            Dim selectedRackBase As New RackBase(CType(_sampleRackComboBox.SelectedItem, Rack), _
                                         CType(_reagentRackComboBox.SelectedItem, Rack))

            ' Either selection may be a placeholder rack.
            If InstrumentManager.Instance.InstrumentState.InstrumentOnline Then

                ' When the check fails the loop asks to eject or cancel: a result of 1 leaves the
                ' dialog open, a non-Abort eject result continues to the download, Abort closes
                ' this dialog with Abort, and InstrumentBusy repeats the prompt while other errors
                ' reach the outer Catch. Exit Sub still runs the outer Finally.
                If Not InstrumentManager.Instance.CheckRackBase(selectedRackBase) Then

                    Do
                        If MyMessageBox.ShowCustomMessageBox(Me, MessageResourceId.InsertCorrectRackPrompt, _
                                ButtonResourceId.EjectrackCancel, 0, 1, 1, MessageBoxIcon.Exclamation) = 1 Then
                            Exit Sub
                        End If

                        Try
                            If EjectRackTrayDialogBox.DoModal(Me, selectedRackBase) <> DialogResult.Abort _
                                    Then Exit Do
                            Me.DialogResult = DialogResult.Abort
                            Exit Sub

                        Catch ime As InstrumentManagerException
                            If ime.Type = InstrumentManagerExceptionType.InstrumentBusy Then
                                ' rerun the loop
                            Else
                                Throw
                            End If
                        End Try
                    Loop

                End If

            End If

            ' Online state is read again here; Finally re-enables the form even if the download
            ' throws. Offline, the selection becomes the prerun rack base that InitializeDialog
            ' reads the next time.
            If InstrumentManager.Instance.InstrumentState.InstrumentOnline Then
                Try
                    Me.Enabled = False
                    InstrumentManager.Instance.DownloadRackBase(selectedRackBase)
                Finally
                    Me.Enabled = True
                End Try
            Else
                InstrumentManager.Instance.InstrumentState.RackBaseForPrerun = selectedRackBase
            End If

            ' Only reached when no error occurred, which closes the modal dialog with OK.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            ' Errors are shown and the dialog stays open for another attempt.
            ExceptionDialogBox.ShowDialog(Me, ex)

        Finally
            EnableUserInterface(True)
        End Try
    End Sub 'okButton_Click

    Private Sub _ejectRackButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ejectRackButton.Click
        Try
            EnableUserInterface(False)

            ' Nothing ejects without a target rack base; an Abort result closes this dialog too.
            If EjectRackTrayDialogBox.DoModal(Me, Nothing) = DialogResult.Abort Then
                Me.DialogResult = DialogResult.Abort
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        Finally
            EnableUserInterface(True)
        End Try
    End Sub

    Private Sub _reagentRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _reagentRackComboBox.SelectedIndexChanged
        Try
            ' SelectedItem can be Nothing, such as after Items.Clear during initialization.
            If Not _reagentRackComboBox.SelectedItem Is Nothing Then
                _rackTray.ReagentRack = CType(_reagentRackComboBox.SelectedItem, Rack)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _sampleRackComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sampleRackComboBox.SelectedIndexChanged
        Try
            If Not _sampleRackComboBox.SelectedItem Is Nothing Then
                _rackTray.SampleRack = CType(_sampleRackComboBox.SelectedItem, Rack)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _rackTray_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _rackTray.MouseMove

        ' Static keeps the flag across calls, so only the first exception raised from mouse moves
        ' is shown rather than one dialog per move.
        Static firstTime As Boolean = True

        Try
            Dim selectedVial As Vial = Nothing
            If _rackTray.HitTest(e.X, e.Y, selectedVial) Then
                If Not selectedVial Is Nothing Then
                    Dim tip As String = RackTray.FormatVialName(selectedVial.FullName, True)
                    ' The tooltip is only replaced when its text changes, not on every move over
                    ' the same vial.
                    If _toolTip.GetToolTip(_rackTray) <> tip Then
                        _toolTip.SetToolTip(_rackTray, tip)
                    End If
                End If
            Else
                ' Moving off any hit object clears the tooltip.
                _toolTip.RemoveAll()
            End If

        Catch ex As Exception
            If firstTime Then
                firstTime = False
                ExceptionDialogBox.ShowDialog(Me, ex)
            End If
        End Try

    End Sub

    Private Sub _rackTray_SampleRackVisibleChanged(ByVal sender As Object, ByVal e As Solrato.Windows.Forms.RackTray.RackVisibleChangedEventArgs) Handles _rackTray.SampleRackVisibleChanged
        Try
            _sampleRackComboBox.Visible = e.Visible
            ' When the sample rack reappears the current combo selection is pushed back to the
            ' tray by calling the handler directly; it ignores its arguments, so Nothing is
            ' passed.
            If e.Visible Then _sampleRackComboBox_SelectedIndexChanged(Me, Nothing)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

End Class
