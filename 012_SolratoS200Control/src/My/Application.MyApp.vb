' Sets up the application framework for the instrument control program and decides, during
' Startup, whether the main form is ever created. Startup runs a fixed chain of checks: runtime
' version, regional number settings, licence agreement, an optional debug-only access-level
' prompt, and, when the add-on package is installed, group membership. Any check that fails sets
' e.Cancel and returns, which ends the application before OnCreateMainForm runs. Only after all
' checks pass does Startup register the thread-exception handler, log the configuration and parse
' the command line. Shutdown removes that handler again and asks the state manager singleton to
' exit.
Option Strict On
Option Explicit On

Imports Solrato.ExceptionManagement
Imports Solrato.Help
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.SharedModules

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Uses Windows authentication and allows several instances to run at once. Settings are
        ''' saved on exit, and the application ends only when the main form closes, not when any
        ''' other form closes.
        ''' </summary>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>
        ''' The framework calls this only after Startup has finished without setting e.Cancel, so a
        ''' cancelled startup never builds the main form.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.MainForm
        End Sub

        ''' <summary>
        ''' Unhooks the handler that Startup adds at its end, then lets the state manager exit.
        ''' Because shutdown follows the main form closing, any error here is shown with no owner
        ''' window.
        ''' </summary>
        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As Global.System.EventArgs) Handles Me.Shutdown
            Try
                RemoveHandler System.Windows.Forms.Application.ThreadException, AddressOf ThreadExceptionHandler
                StateManager.Instance.ExitSoftware()
            Catch ex As Exception
                ExceptionDialogBox.ShowDialog(Nothing, ex)
            End Try
        End Sub

        ''' <summary>
        ''' The order of the checks matters. The licence and debug prompts are shown before the
        ''' splash screen appears, and the membership check runs after it.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Try

                ' .NET Framework 4.8 runs on the 4.0 runtime, so Environment.Version reports major
                ' version 4; any other runtime cancels startup.
                If (Environment.Version().Major <> 4) Then
                    MessageBox.Show("Solrato S200 Control Software requires .NET Framework 4.8" + Environment.NewLine + _
                                    "Microsoft .NET Framework 4.8 is not installed on this computer." + Environment.NewLine + Environment.NewLine + _
                                    "Please reinstall Solrato S200 Control Software to correct the problem.", "Solrato S200 Control Software", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                    Exit Sub
                End If

                ' Only a NumberConversionException cancels startup here. Any other exception is
                ' rethrown to the outer Catch, which shows it but leaves e.Cancel unset, so the
                ' main form is still created.
                Try
                    NumberConverter.VerifyRegionalSettings()
                Catch ex As NumberConversionException
                    MessageBox.Show("The regional settings are not correct. The following rules must be fullfilled:" + vbCrLf + vbCrLf + _
                                    "Numbers decimal symbol must be same as currency decimal symbol." + vbCrLf + _
                                    "Numbers decimal symbol must not be same as numbers digit grouping symbol." + vbCrLf + _
                                    "Numbers digit grouping symbol must not be same as currency decimal symbol." + vbCrLf + _
                                    "Currency decimal symbol must not be same as currency digit grouping symbol." + vbCrLf + _
                                    "Currency digit grouping symbol must not be same as numbers decimal symbol." + vbCrLf + vbCrLf + _
                                    "Change the regional settings and restart the application.", "Solrato S200 Control Software", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                    Exit Sub
                Catch ex As Exception
                    Throw
                End Try

                ReportManagerHelper.AddRegistryKeys()

                ' Any dialog result other than OK cancels startup, and closing the window counts
                ' as not OK. The Using block disposes the dialog, and its icon comes from a
                ' resource embedded in this assembly.
                If EULASettings.CanShowEULA Then

                    Using agreementForm As New LicenseAgreementDialog(True, "Solrato S200 Control Software")
                        agreementForm.Icon = New Icon(Me.GetType.Assembly.GetManifestResourceStream("Solrato.S200.Control.controlProduct_256x256.ico"))
                        If agreementForm.ShowDialog() <> DialogResult.OK Then
                            e.Cancel = True
                            Exit Sub
                        End If

                    End Using

                End If
                'BIA-2216
                If (InstalledAddonPackages.GxpPackagedInstalled AndAlso (System.Diagnostics.Debugger.IsAttached)) Then

                    ' Runs only when the add-on package is installed and a debugger is attached.
                    ' Yes selects Administrator, No selects Developer, and Cancel or closing the
                    ' box selects User.
                    Dim result = MessageBox.Show("Detta ger dig mjlighet att byta BIA* anvndarniv. " + vbLf + vbLf + _
                                                 "Fr att bli Administratr  ->  Tryck Ja" + vbLf + _
                                                 "Fr att bli Developer  ->  Tryck Nej" + vbLf + _
                                                 "Fr att bli User ->  Tryck Avbryt", "DEBUG Feature", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    Select Case result
                        Case DialogResult.Yes
                            CurrentUserAccessLevel.SetCurrentUserLevel_DEBUGONLY(SolratoUserAccessLevels.Administrator)
                        Case DialogResult.No
                            CurrentUserAccessLevel.SetCurrentUserLevel_DEBUGONLY(SolratoUserAccessLevels.Developer)
                        Case Else
                            CurrentUserAccessLevel.SetCurrentUserLevel_DEBUGONLY(SolratoUserAccessLevels.User)
                    End Select

                End If

                ' The splash is shown with no owner. The membership-failure branch below hides it
                ' before showing its own message so that the message is not hidden behind it.
                AboutDialogBox.ShowSplashScreen(Nothing)

                ' Both help files are resolved against the executable's startup folder. Which one
                ' is used depends only on whether the add-on package is installed.
                If (InstalledAddonPackages.GxpPackagedInstalled) Then ' BIA-2245 - use X help file if X is installed  
                    HelpManager.Instance.HelpFilePath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Solrato.S200.ControlX.exe.chm")
                Else
                    HelpManager.Instance.HelpFilePath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Solrato.S200.Control.exe.chm")
                End If

                'Added BIA-1969 
                If (InstalledAddonPackages.GxpPackagedInstalled) Then
                    ' Membership is enforced only when the add-on package is installed. Without
                    ' the package, a user outside every recognised group still reaches the main
                    ' form.
                    If (CurrentUserAccessLevel.CurrentUserLevel = SolratoUserAccessLevels.NotMemberOfAnySolratoGroup) Then
                        AboutDialogBox.HideSplashScreen()
                        MessageBox.Show("Only users that are members of any of the following groups may run this software:" + vbLf + _
                                "BIAuser" + vbLf + _
                                "BIAdeveloper" + vbLf + _
                                "BIAadministrator" + vbLf + _
                                "Contact your system Administrator", System.Windows.Forms.Application.ProductName, Global.System.Windows.Forms.MessageBoxButtons.OK, Global.System.Windows.Forms.MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

                ' Add the ThreadExceptionHandler method to the collection of request handlers for the 
                ' ApplicationThreadException event.
                AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ThreadExceptionHandler

                'BIA-1374
                UsageLog.LogConfiguration("Solrato S200 Control Software", Product.applicationVersion_gb)

                ' Handle command line arguments
                ParseCommandLine()

            Catch ex As Exception
                ' Exceptions from any step above are shown here, but startup is not cancelled.
                ExceptionDialogBox.ShowDialog(Nothing, ex)
            End Try
        End Sub

        ''' <summary>
        ''' A ThreadAbortException is ignored and gets no dialog. If the exception dialog itself
        ''' throws, the second exception is reported through the exception manager with the main
        ''' form as owner.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Try
                If Not TypeOf e.Exception Is Threading.ThreadAbortException Then
                    ExceptionDialogBox.ShowDialog(e.Exception)
                End If
            Catch ex As Exception
                ExceptionManager.Instance.ShowDialog(mainForm_gb, ex)
            End Try
        End Sub

    End Class

End Namespace
