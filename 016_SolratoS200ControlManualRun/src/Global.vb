' Module-level shared state for the manual-run component: the wizard service and data manager
' references, names and keys for property bags and variables, and a helper that opens context
' help.
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Help

Friend Module [Global]

#Region "Shared variables/properties/methods"

    Public myWizardService_gb As WizardService

    Public Const METHOD_TEMPLATE_BAG As String = "MethodTemplate"
    Public Const METHOD_KEY As String = "Method"

    Public Const CONFIG_BAG As String = "Config"
    Public Const MAXCYCLETIME_KEY As String = "MaxCycleTime"

    Public Const _MODE_COLLECTION_RATE_VARIABLE As String = "$(ModeCollectionRate)"

    Public myDataManager_gb As Solrato.Data.ControlDataManagement.DataManager

#End Region

    Public Sub [MyShowHelpTopic](ByVal owner As Form, ByVal topic As HelpTopics)
        Try
            ' The topic name is "ManualRun_" plus the enum member name, so
            ' HelpTopics.InsertCommandDialogBox opens "ManualRun_InsertCommandDialogBox"; errors
            ' are shown to the user, not rethrown.
            HelpManager.Instance.ShowHelp(owner, HelpNavigator.Topic, "ManualRun_" + topic.ToString)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

End Module
