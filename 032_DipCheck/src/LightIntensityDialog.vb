Option Explicit On

Imports Solrato.MessageManagement
Imports Solrato.ExceptionManagement
Imports System.ComponentModel

''' <summary>
''' Dialog that reads and sets the light intensity over _lightLink; the text box shows percent,
''' while the instrument takes a fraction from 0 to 1.
''' </summary>
Public Class LightIntensityDialog

#Region "Enums"
    ''' <summary>
    ''' Stored in _lightLink.Tag so the Stdout handler knows whether output lines are readings to
    ''' show.
    ''' </summary>
    Private Enum QueryType
        GET_VALUE
        SET_VALUE
    End Enum
#End Region

#Region "Member Declarations"
    ' processing unit
    Private _currentProcessingUnit As String = ""
#End Region

#Region "Non-EventHandling Methods"
    ''' <summary>
    ''' Reset Light Intensity In Unexpected Quit Case
    ''' </summary>
    Public Sub ResetToDefault()
        Dim currentCursor As Cursor = Cursor.Current
        Cursor = Cursors.WaitCursor

        Me.SendGetDefaultValue()

        ' Waits at most 10 x 500 ms = 5 s for the default reply; DoEvents lets the Stdout event
        ' fill the text box before it is sent back. After the timeout it goes on and sends
        ' whatever text the box holds.
        Dim count As Integer = 10
        While _lightLink.Busy And count > 0
            Application.DoEvents()
            System.Threading.Thread.Sleep(500)
            count -= 1
        End While

        If _lightLink.ConnectionState = AxBCOMLNKLib.lnkConnection.lnkOn Then
            Me.SendSetValue(_intensityTextBox.Text)
        Else
            MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "FailedToReset")
        End If

        Cursor = currentCursor
    End Sub
#End Region

#Region "Construction"
    ''' <summary>
    ''' The processing unit name is compared without case to choose the command syntax.
    ''' </summary>
    Public Sub New(ByVal currentProcessingUnit As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' initialize current processing unit
        _currentProcessingUnit = currentProcessingUnit

        'Add any initialization after the InitializeComponent() call
        Init()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Initialize member variables
    ''' </summary>
    Private Sub Init()
        With Me._lightLink
            ' The port is set before Init sends its first query.
            .ComPort = ComPort
        End With

        ' change the cursor to WaitCursor
        Me.Cursor = Cursors.WaitCursor

        ' sending query to laser intensity current value
        Me.SendGetIntensityValue()
    End Sub

    ''' <summary>
    ''' The reply comes through Stdout like a normal reading, so this only puts the default in the
    ''' text box. Restore stops there, while ResetToDefault also sends it.
    ''' </summary>
    Private Sub SendGetDefaultValue()
        Me._lightLink.Tag = QueryType.GET_VALUE
        If String.Compare(_currentProcessingUnit, "SPRAC", True) = 0 Then
            Me._lightLink.Spawn = "config default_intensity"
        Else
            Me._lightLink.Spawn = "config default_intensity"
        End If
    End Sub

    Private Sub SendGetIntensityValue()
        ' Tag must be set before Spawn so the reply is shown.
        Me._lightLink.Tag = QueryType.GET_VALUE
        If String.Compare(_currentProcessingUnit, "SPRAC", True) = 0 Then
            Me._lightLink.Spawn = "config intensity"
        Else
            Me._lightLink.Spawn = "config intensity"
        End If
    End Sub

    Private Sub SendSetValue(ByVal intensityStr As String)
        ' percentage convert to float number between 0 - 1
        Dim intensity As Double = CDbl(Me._intensityTextBox.Text)
        intensity = intensity / 100
        ' Invariant culture always gives a decimal point, e.g. 42.5 -> 0.425 -> "0.4250".
        Dim intensityValueString As String = intensity.ToString("0.0000", Globalization.NumberFormatInfo.InvariantInfo)
        ' With SET_VALUE in Tag, output from the set command is not written to the text box.
        Me._lightLink.Tag = QueryType.SET_VALUE
        ' SPRAC and T200 take led_set through QueueSpawn; other units take config intensity=.
        If (String.Compare(_currentProcessingUnit, "SPRAC", True) = 0) _
         Or (String.Compare(_currentProcessingUnit, "T200", True) = 0) Then
            _lightLink.QueueSpawn = "led_set " + intensityValueString.Trim() + " -d"
        Else
            _lightLink.Spawn = "config intensity=" + intensityValueString.Trim()
        End If
    End Sub
#End Region

#Region "Client EventHandlers"
    ''' <summary>
    ''' This method validate the input intenstity value,not greater
    ''' than 100 and not less than 0
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _intensityTextBox_Validating(ByVal sender As Object, _
                                  ByVal e As System.ComponentModel.CancelEventArgs) _
                                  Handles _intensityTextBox.Validating
        Try
            Dim currentInput As Double
            ' The range 0 to 100 is inclusive; text that fails to parse is rejected with the same
            ' message.
            If Double.TryParse(_intensityTextBox.Text, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.CurrentInfo, currentInput) Then
                If ((currentInput < 0) Or (currentInput > 100)) Then
                    MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "FailedValidateLightIntensity", _intensityTextBox.Text)
                    e.Cancel = True
                End If
            Else
                ' Convert to Double failed
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "FailedValidateLightIntensity", _intensityTextBox.Text)
                e.Cancel = True
            End If
        Catch ex As Exception
            MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "FailedValidateLightIntensity", _intensityTextBox.Text)
            e.Cancel = True
        End Try
    End Sub

    Private Sub _intensityTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _intensityTextBox.KeyPress
        Try
            ' filter key input
            If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsPunctuation(e.KeyChar)) Then
                e.Handled = True
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Event handler for when the status of
    ''' a connection changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _lightLink_Connection(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ConnectionEvent) Handles _lightLink.Connection
        Try
            Select Case CType(e.connection, AxBCOMLNKLib.lnkConnection)
                Case AxBCOMLNKLib.lnkConnection.lnkOff
                Case AxBCOMLNKLib.lnkConnection.lnkFailed
                Case AxBCOMLNKLib.lnkConnection.lnkPending
                Case AxBCOMLNKLib.lnkConnection.lnkOn
            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Event handler for data received from
    ''' an unprompted process.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _lightLink_Stdout(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_StdoutEvent) Handles _lightLink.Stdout
        Try
            'check if the request contains the get intensity query string
            If CInt(Me._lightLink.Tag) = QueryType.GET_VALUE Then
                'check if the received string is an intensity value
                If e.szLine.IndexOf("="c) <> -1 Then
                    'Print the value to the screen with 2 decimals
                    Dim strVal As String = CStr(e.szLine.Substring(e.szLine.IndexOf("="c) + 1))
                    ' Val reads the text after '=' with a '.' decimal point, e.g. "0.4250" ->
                    ' 42.5.
                    Me._intensityTextBox.Text = Format(Val(strVal) * 100, "#0.##")
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Event handler for when a process exits.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _lightLink_Exitcode(ByVal sender As Object, ByVal e As AxBCOMLNKLib._DBComLnkEvents_ExitcodeEvent) Handles _lightLink.Exitcode
        Dim msg As String
        Try
            ' change cursor to normal state
            Me.Cursor = Cursors.Default
            'If the process exited successfully return
            If e.exitcode = 0 Then Exit Sub
            'Dispay an error message
            msg = [Global].ConvertOS9Exitcode(e.exitcode)
            MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "InstrumentError", msg)
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _setButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _setButton.Click
        Try
            'Check connection state
            If Me._lightLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If

            ' change the cursor to WaitCursor
            Me.Cursor = Cursors.WaitCursor

            'Get the value to apply from the text box
            Me.SendSetValue(Me._intensityTextBox.Text)

        Catch ex As Exception
            ' The send failed, so no Exitcode event will reset the cursor.
            Me.Cursor = Cursors.Default
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _restoreButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _restoreButton.Click
        Try
            ' Check connection state
            If Me._lightLink.ConnectionState <> AxBCOMLNKLib.lnkConnection.lnkOn Then
                MessageManager.Instance.ShowDialog(Me, "DipCheckMessages", "NoConnectionWithInstrument")
                Exit Sub
            End If

            ' change the cursor to WaitCursor
            Cursor = Cursors.WaitCursor

            ' restore default laser intensity value
            SendGetDefaultValue()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        ' Hide keeps the dialog and its link for later use. This button does not cause validation,
        ' so invalid text does not block it.
        Me.Hide()
    End Sub

    Private Sub LightIntensityDialog_FormClosing(ByVal sender As Object, _
                                ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' handle FormClosing event when user click the "Close" Button while didn't click set button, client code will not reset
        ' the default light intensity. Does not occur when parent form calls the close method
        If e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
        Else
            Try
                ' Turning off validation stops a text box holding an invalid value from cancelling
                ' the close.
                For Each theControl As System.Windows.Forms.Control In Me.Controls()
                    theControl.CausesValidation = False
                Next
            Catch ex As Exception
                ' do nothing
            End Try
        End If
    End Sub
#End Region

End Class
