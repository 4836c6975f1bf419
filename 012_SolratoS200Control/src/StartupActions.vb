' Runs the startup sequence as steps on the BackgroundWorkerSteps framework: StartWorking builds
' the step array in a fixed order and hands control to StartNextStep. The connection step stores
' whether connecting to the instrument and its configuration succeeded, and reports that result
' from OnContinueWorking. The reference-manager step posts main-panel status messages when
' ReferenceManager reports saved metadata or failed commits.
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.UIFramework

Partial Friend Class StartupActions
    Inherits BackgroundWorkerSteps

#Region " Macros "
    ' SEQ_ITEM_START(CloseSplash)
    Private Class StepIds
        ''' <summary>
        ''' Each id is handed to its step's base constructor and matches that step's position in the
        ''' array built by MyCreateSteps.
        ''' </summary>
        Public Const ConnectToInstrument = 1
        Public Const EvaluateReferenceManagerStartupCommit = 2
        Public Const EvaluateS200StartupContinuation = 3
    End Class

    Private Function MyCreateSteps() As StartupStep()
        Dim steps = New StartupStep() _
    { _
        New ConnectToInstrument _
        , New EvaluateReferenceManagerStartupCommit _
        , New EvaluateS200StartupContinuation _
    }

        Return steps
    End Function
    ' SEQ_ITEM_END
#End Region

    ''' <summary>
    ''' Replaces _steps with freshly created steps before calling StartNextStep, so the array is set
    ''' each time the sequence starts.
    ''' </summary>
    Public Overrides Sub StartWorking()
        _steps = MyCreateSteps()
        StartNextStep()
    End Sub

#Region " Classes "

#Region " ConnectToInstrument "
    ' DEC_ITEM_START(ConnectToInstrument)
    Private Class ConnectToInstrument
        Inherits UserActionStep
        ' Private declarations
        Private Shared _isSuccessful As Boolean


        ' Interface of step
        Public Sub New()
            MyBase.New(StepIds.ConnectToInstrument)
        End Sub

        ' Keep this in sync with ConnectUserActionStep in ConnectionManager.vb
        Protected Overrides Sub DoUserAction()
            ' This flag starts as False and is passed to the call; its value after the call is not
            ' read here.
            Dim socketJustCreated = New Boolean
            ' A Shared field holds the result, so one value serves every instance and persists
            ' until the next attempt overwrites it.
            _isSuccessful = ConnectionManager.ConnectToInstrumentAndConfiguration(True, socketJustCreated)
        End Sub

        Protected Overrides Function OnContinueWorking() As Boolean
            If Not _isSuccessful Then
                Return False
            Else
                Return True
            End If
        End Function
    End Class
    ' DEC_ITEM_END
#End Region

#Region " EvaluateReferenceManagerStartupCommit "
    ' DEC_ITEM_START(EvaluateReferenceManagerStartupCommit)
    Private Class EvaluateReferenceManagerStartupCommit
        Inherits AutomaticStep
        ' Private declarations

        ' Interface of step
        Public Sub New()
            MyBase.New(StepIds.EvaluateReferenceManagerStartupCommit)
        End Sub

        ''' <summary>
        ''' The two checks are independent: with savedCount 2 and errorcount 1, both messages are
        ''' set, and the lost-attachments message is set last.
        ''' </summary>
        Protected Overrides Sub DoAutomaticStep()
            ' Get the number of out of sequence files
            Dim errorcount = ReferenceManager.Instance.CommitFailCount
            Dim savedCount = ReferenceManager.Instance.SavedCount

            If savedCount > 0 Then
                ' Let the user know that the software saved the metadata
                Dim message = New ExtendedMessage(SeverityTypeReference.Information)
                message.Message = Localizer.GetString("StartupStringsAttachmentFilesUpdated")
                MainPanelStatusManager.Instance.SetStatusMessage(message)
            End If

            If errorcount > 0 Then
                ' Let the user know that the software detected lost items
                Dim message = New ExtendedMessage(SeverityTypeReference.Information)
                message.Message = Localizer.GetString("StartupStringsLostAttachmentsFound")
                MainPanelStatusManager.Instance.SetStatusMessage(message)
            End If
        End Sub
    End Class
    ' DEC_ITEM_END
#End Region

#End Region

End Class
