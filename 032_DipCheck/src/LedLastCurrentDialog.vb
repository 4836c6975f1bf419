' Reads and writes an instrument's LED last-current setting through a command link on the shared
' COM port. Construction loads the allowed range and the interval text from configuration and
' sends a read query. The Stdout handler copies the text after '=' into the text box, but only
' while the link's Tag marks a read. The Set button checks the connection, validates the typed
' value and queues the write commands. The Exitcode handler restores the cursor and reports any
' nonzero instrument exit code.
Option Strict On
Option Explicit On

Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement
Imports Solrato.ConfigurationManagement
Imports AxBCOMLNKLib

Public Class LedLastCurrentDialog

#Region " Types "

    ''' <summary>
    ''' Stored in the link's Tag so the Stdout handler can tell output from a read query apart from
    ''' output from a write.
    ''' </summary>
    Private Enum QueryType
        GET_VALUE
        SET_VALUE
    End Enum

#End Region

#Region " Construction and initialization "

    Public Sub New(ByVal currentProcessingUnit As String)

        InitializeComponent()

        _currentProcessingUnit = currentProcessingUnit
        Init()

    End Sub

    Private Sub Init()

        ' The wait cursor stays until the Exitcode handler resets it, or until an unsupported unit
        ' is reported.
        Me.Cursor = Cursors.WaitCursor
        ' min and max led last current values
        _minLedLastCurrent = CInt(ConfigurationManager.Instance.GetSetting("ledSetCurrentMin"))
        ' SendSetValue treats both bounds as inclusive.
        _maxLedLastCurrent = CInt(ConfigurationManager.Instance.GetSetting("ledSetCurrentMax"))

        ' The interval is only displayed; validation uses the min and max settings.
        _intervalLabel.Text = ConfigurationManager.Instance.GetSetting("ledSetCurrentInterval")

        ' COM Link init
        _ledLastCurrentLink.ComPort = [Global].ComPort

        ' get current value for led_last_current
        SendGetLedLastCurrentValue()

    End Sub

    Private Sub SendGetLedLastCurrentValue()
        ' Tag is set before spawning so that output lines arriving for this query are copied into
        ' the text box.
        _ledLastCurrentLink.Tag = QueryType.GET_VALUE
        ' The case-insensitive match allows only SPRAC and T200; any other unit gets a message and
        ' the cursor is reset here, since nothing is spawned.
        If String.Compare(_currentProcessingUnit, "SPRAC", True) = 0 OrElse _
            String.Compare(_currentProcessingUnit, "T200", True) = 0 Then

            _ledLastCurrentLink.Spawn = "config led_last_current"
        Else
            Me.Cursor = Cursors.Default
            MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "LedSetNotExisting")
        End If
    End Sub

#End Region

#Region " Functionality "

    Private Sub SendSetValue(ByVal ledLastCurrentString As String)
        Dim ledLastCurrent As Integer

        ' TryParse rejects empty or overflowing text; with min 10 and max 50, "30" passes while
        ' "60" or "" shows ValueNotInInterval.
        If Int32.TryParse(ledLastCurrentString, ledLastCurrent) _
            AndAlso ledLastCurrent >= _minLedLastCurrent AndAlso _
            ledLastCurrent <= _maxLedLastCurrent Then
            ' success

            _ledLastCurrentLink.Tag = QueryType.SET_VALUE
            If String.Compare(_currentProcessingUnit, "SPRAC", True) = 0 Or String.Compare(_currentProcessingUnit, "T200", True) = 0 Then
                ' The two commands are queued in order, the write first and then "led_set C";
                ' because Tag is SET_VALUE, their output does not overwrite the text box.
                _ledLastCurrentLink.QueueSpawn = "config led_last_current=" & ledLastCurrent
                _ledLastCurrentLink.QueueSpawn = "led_set C"
            Else
                Me.Cursor = Cursors.Default
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "LedSetNotExisting")
            End If

        Else
            ' input error
            Me.Cursor = Cursors.Default
            MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "ValueNotInInterval")

            Exit Sub
        End If
    End Sub

    Public Function GetLedLastCurrent() As Integer
        ' CInt throws if the box is empty or holds non-numeric text.
        Return CInt(_ledLastCurrentTextBox.Text)
    End Function

    Private _currentProcessingUnit As String = ""

    Private _minLedLastCurrent As Integer
    Private _maxLedLastCurrent As Integer

#End Region

#Region "Eventhandler"

    Private Sub _ledLastCurrentTextBox_KeyPress(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _ledLastCurrentTextBox.KeyPress
        Try
            ' Control characters such as backspace are allowed so the value can still be edited.
            If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
                e.Handled = True             ' ignore other characters
            End If
        Catch ex As Exception
            ' nop
        End Try
    End Sub

    ' "The Connection event fires when the component changes its status."       Page 45 in Objective Components
    Private Sub _ledLastCurrentLink_Connection(ByVal sender As Object, _
            ByVal e As _DBComLnkEvents_ConnectionEvent) _
            Handles _ledLastCurrentLink.Connection
        Try
            ' Every case is empty, so status changes have no effect here.
            Select Case e.connection

                Case 1 'open
                Case 2 'error
                Case 3 'ready
                Case 4 'busy
            End Select
        Catch ex As Exception
            ' nop
        End Try
    End Sub

    Private Sub _ledLastCurrentLink_Stdout(ByVal sender As Object, _
        ByVal e As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) _
        Handles _ledLastCurrentLink.Stdout
        Try
            ' A reply such as "led_last_current=35" puts "35" into the box; lines without '=' are
            ' ignored.
            If CType(_ledLastCurrentLink.Tag, Integer) = QueryType.GET_VALUE AndAlso e.szLine.IndexOf("="c) <> -1 Then
                Dim ledLastCurrentString As String = e.szLine.Substring(e.szLine.IndexOf("="c) + 1)
                _ledLastCurrentTextBox.Text = ledLastCurrentString
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)

        End Try
    End Sub

    Private Sub _ledLastCurrentLink_Exitcode(ByVal sender As Object, _
        ByVal e As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) _
        Handles _ledLastCurrentLink.Exitcode

        Try
            Me.Cursor = Cursors.Default

            ' Exit code 0 counts as success; other codes are converted by
            ' [Global].ConvertOS9Exitcode for the message.
            If e.exitcode <> 0 Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "InstrumentError", _
                    [Global].ConvertOS9Exitcode(e.exitcode))
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Button Eventhandler "

    Private Sub _setButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _setButton.Click
        Try
            ' No command is sent unless the link reports lnkOn.
            If _ledLastCurrentLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then ' ready
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            SendSetValue(_ledLastCurrentTextBox.Text)
        Catch ex As Exception
            ' The cursor is reset here because a failure may mean no exit code will follow.
            Me.Cursor = Cursors.Default
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Me.Close()
    End Sub

#End Region

End Class
