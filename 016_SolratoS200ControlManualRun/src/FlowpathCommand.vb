' Represents a manual-run command that switches the instrument flow path, with command text such
' as "Flowpath X". TryParseCommandText builds instances from text, and UpdateCommandText builds
' the text back from _flowpath. Start takes the method lines from the wizard definition,
' substitutes the flow path into them, and runs them as a subsequence. A private constructor makes
' a placeholder with no flow path, whose text is just the bare keyword.
Option Compare Text

Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement

Public Class FlowpathCommand
    Inherits CommandBase


    Private Const _FLOWPATH_COMMAND As String = "Flowpath"

    Private _emptyPlacholder As Boolean = False

    Private Const _FLOWPATH_BAG As String = "FlowPath"
    Private Const _METHODLINES_KEY As String = "MethodLines"

    Public Overloads Overrides ReadOnly Property InstrumentCommandSequence() As String
        Get
            Try
                ' The "$(Flowpath)" token in the stored method lines is replaced by this command's
                ' flow path. If reading the definition fails, the error is shown and an empty
                ' sequence is returned.
                Return Replace(myWizardService_gb.WizardDefinition.GetString(_FLOWPATH_BAG, _METHODLINES_KEY), "$(Flowpath)", _flowpath)
            Catch ex As Exception
                ControlSoftware.ShowExceptionMessage(ex)
            End Try
            Return ""
        End Get
    End Property


    Public Shared Function CreatePlaceholderObject() As FlowpathCommand
        Return New FlowpathCommand()
    End Function

    Private _flowpath As String

    Public Sub New(ByVal flowpath As String)
        MyBase.New(CommandTypes.Flowpath)
        _flowpath = flowpath
        UpdateCommandText()
    End Sub

    Private Sub New()
        MyBase.New(CommandTypes.Flowpath)
        _emptyPlacholder = True
        UpdateCommandText()
    End Sub

    Public Overrides Function VerifyBeforeStart() As Boolean
        ' Verification passes when _flowpath occurs anywhere in the decoded detection-mode string,
        ' because IndexOf returns -1 only when it is absent.
        If (FlowpathAndDetectionUserControl.DecodeDetectionMode(CurrentStatus.DetectionMode).IndexOf(_flowpath) >= 0) Then
            Return True
        End If
        Return False
    End Function


    Public Overrides Sub Start()
        Try
            State = CommandStates.Running
            Dim _commandSequence As String = InstrumentCommandSequence
            ' A False result is turned into an exception, so the Catch below both reports it and
            ' marks the command Bomb.
            If InstrumentManager.Instance.RunSubSequence(_FLOWPATH_BAG, _commandSequence, SubSequenceType.APROG) Then
                ' CurrentStatus is updated only after the subsequence has started successfully.
                CurrentStatus.Flowpath = _flowpath
                UsageLog.LogUsage(_FLOWPATH_BAG, LogClass.WIZARD, LogType.COUNT)
            Else
                Throw New ManualRunException(ManualRunExceptionType.FailedToStartSubSequence, _commandSequence)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            State = CommandStates.Bomb
        End Try
    End Sub

    Public Overrides Function EditCommand(ByVal parent As Form) As Boolean
        Try
            ' Freeze is held for the duration of the dialog and released in Finally, even if the
            ' dialog throws.
            Freeze = True
            If FlowpathDialogBox.EditCommand(parent, Me, _flowpath) Then
                ' A successful edit moves a command that failed verification back to Queued, so it
                ' can be verified again.
                If State = CommandStates.VerificationFailed Then
                    State = CommandStates.Queued
                End If
                UpdateCommandText()
                Return True
            End If
            Return False
        Finally
            Freeze = False
        End Try
    End Function


#Region "Properties"

    Public Overloads Overrides Sub UpdateCommandText()
        If _emptyPlacholder Then
            CommandText = _FLOWPATH_COMMAND
        Else
            CommandText = _FLOWPATH_COMMAND & " " & _flowpath
        End If
    End Sub

#End Region

#Region "Parsing"
    Public Overrides Function TryParseCommandText(ByVal text As String, ByRef command As CommandBase, ByRef errorMessage As String) As Boolean
        'get rid of any leading or trailing spaces
        text = text.Trim
        ' True means the text was recognised as a Flowpath command even when it is malformed. In
        ' that case command stays Nothing and errorMessage explains why. False means the text
        ' belongs to some other command.
        If text.ToUpper.StartsWith(_FLOWPATH_COMMAND.ToUpper) Then
            command = Nothing
            ' split on a space. I must have exactly 2
            Dim splitArray As String() = text.Split(New Char() {" "c})
            If splitArray.Length = 2 Then
                command = New FlowpathCommand(splitArray(1))
                Return True
            Else
                errorMessage = "Invalid number of Flowpath parameters, expects a single parameter"
                Return True
            End If
        End If
        Return False
    End Function

#End Region

End Class
