' Drives the chip calibration form and the air sensor calibration through the instrument link.
' Each step clicks a button only after the previous reply has enabled it, then waits on the form's
' text boxes for the instrument's answer. The order of clicks matters: each click is the next step
' of the calibration and depends on the state the previous reply left.
Imports AxBCOMLNKLib
Imports PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
Imports CalibrationForm = PELMEVEL.Healthcare.Tools.ChipCalibration.CalibChFrm

''' <summary>
''' The service programs on the instrument stand-in. The links deliver their events through the message loop of
''' the thread that made them, so each step pumps messages until its condition holds.
''' </summary>
Public Class ServiceToolsTests

    ''' <summary>
    ''' Fails the test once the deadline passes. Until then it lets queued messages run, including
    ''' the link's events, and sleeps 20 ms between checks. A 30-second wait therefore polls at most
    ''' about 1500 times.
    ''' </summary>
    Private Shared Sub PumpUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub ChipCalibrationStoresTheAdjustedDockPosition()
        Using form As New CalibrationForm()
            form.Show()
            PumpUntil(Function() form.Text1.Text = "0,0")
            form.DockBtn.PerformClick()
            PumpUntil(Function() form.homeBtn.Enabled)
            form.homeBtn.PerformClick()
            PumpUntil(Function() form.Text2.Text = "HOME" AndAlso form.testBtn.Enabled)
            form.testBtn.PerformClick()
            PumpUntil(Function() form.Text3.Text = "LOADED" AndAlso form.OutBtn.Enabled)
            form.OutBtn.PerformClick()
            ' The out position is reached once Text2 is neither "HOME" nor empty. That value is
            ' kept so the next step can see the adjustment change it.
            PumpUntil(Function() form.OutPosBtn.Enabled AndAlso form.Text2.Text <> "HOME" AndAlso form.Text2.Text <> "")
            Dim position = form.Text2.Text
            form.OutPosBtn.PerformClick()
            ' Update is clicked only after the adjustment has changed the shown position and
            ' enabled the update button.
            PumpUntil(Function() form.Text2.Text <> position AndAlso form.updateBtn.Enabled)
            Dim adjusted = form.Text2.Text.Trim()
            form.updateBtn.PerformClick()
            ' Text1 began as "0,0" and must end as "0," followed by the adjusted position, so
            ' Update replaced only the second value of the pair.
            PumpUntil(Function() form.Text1.Text = "0," & adjusted)
        End Using
    End Sub

    <Fact>
    Public Sub ChipCalibrationSensorStepKeepsItsButtonsAfterUpdate()
        Using form As New CalibrationForm()
            form.Show()
            ' This test needs only the dock step to be ready, whatever position Text1 shows. It
            ' then goes on to the sensor step with Next instead of Dock.
            PumpUntil(Function() form.Text1.Text <> "" AndAlso form.DockBtn.Enabled)
            form.nextBtn.PerformClick()
            PumpUntil(Function() form.homeBtn.Enabled)
            form.homeBtn.PerformClick()
            ' Out is clicked only once the link is no longer busy with the home command.
            PumpUntil(Function() form.Text2.Text = "HOME" AndAlso Not form.BComLnk1.Busy)
            form.OutBtn.PerformClick()
            PumpUntil(Function() form.Text2.Text = "0" AndAlso form.OutPosBtn.Enabled)
            form.OutPosBtn.PerformClick()
            PumpUntil(Function() form.Text2.Text <> "0" AndAlso form.updateBtn.Enabled)
            Dim adjusted = form.Text2.Text.Trim()
            form.updateBtn.PerformClick()
            ' Text1 now shows the adjusted value on its own. The form must be enabled again before
            ' Back can be clicked.
            PumpUntil(Function() form.Text1.Text = adjusted AndAlso form.Enabled)
            ' Back to the dock step: the optical unit's reply gives the buttons back.
            form.backBtn.PerformClick()
            ' A 10-second limit is used here instead of the default 30.
            PumpUntil(Function() form.testBtn.Enabled AndAlso form.chipSensorBtn.Enabled, 10)
        End Using
    End Sub

    <Fact>
    Public Sub AirSensorCalibrationValuesAreReadAndWritten()
        Using host As New Form(), link As New AxBComLnk()
            ' The ActiveX link is initialised while it is added to a form, and the form is shown,
            ' so the link has a window whose message loop delivers its events.
            CType(link, ComponentModel.ISupportInitialize).BeginInit()
            host.Controls.Add(link)
            CType(link, ComponentModel.ISupportInitialize).EndInit()
            host.Show()
            Dim log As New LogManager()
            Dim manager As New InstrumentManager(link, log)
            Dim state As ConnectionState = ConnectionState.Offline
            ' The handler stores the latest reported state, which the next PumpUntil polls until
            ' it reaches Ready.
            AddHandler manager.ConnectionStateChanged, Sub(sender, e) state = e.ConnectionState
            manager.ConnectToInstrument(3)
            PumpUntil(Function() state = ConnectionState.Ready)

            Dim config = manager.GetCalibrationValues()
            Assert.False(config.UseDefaults)
            ' A changed value is written and read back, which shows that SetCalibrationValues
            ' reaches the instrument.
            config.RAt4 = "8100"
            manager.SetCalibrationValues(config)
            Assert.Equal("8100", manager.GetCalibrationValues().RAt4)

            ' A failing command falls back to the instrument defaults and logs the failure.
            link.ComPort = 0
            Assert.True(manager.GetCalibrationValues().UseDefaults)
            Assert.Equal(LogLevel.Critical, log.LogItems.Last().Level)
        End Using
    End Sub

End Class
