' Checks how MDLHandler.ReplaceMDLMainCode treats a ($APROG_START_FLOW) line in MDL text. Both
' tests compare the whole returned text with an expected one, through a helper that runs each call
' on its own thread under a time limit.
Imports System.Text
Imports System.Threading
Imports Solrato.S200.WizardsUtil

''' <summary>
''' The flow placeholder that the instrument-specific code writes before the run starts, as
''' Setup Run's MDL text replaces it.
''' </summary>
Public Class MDLHandlerTests

    ''' <summary>
    ''' Runs the replacement on a separate thread, so a call that never returns fails the test after
    ''' 10000 ms instead of hanging the run. An exception thrown on that thread is kept in failure
    ''' and then asserted to be Nothing.
    ''' </summary>
    Private Shared Function ReplaceMainCode(ByVal code As String) As String
        Dim result As String = Nothing
        Dim failure As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         result = MDLHandler.ReplaceMDLMainCode(New StringBuilder(code), "").ToString()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        ' A background thread does not keep the test process alive if the join times out.
        worker.IsBackground = True
        worker.Start()
        Assert.True(worker.Join(10000), "ReplaceMDLMainCode did not return")
        Assert.Null(failure)
        Return result
    End Function

    <Fact>
    Public Sub AFlowMarkerWithoutAFlowCommandAfterItIsRemoved()
        ' No Flow line follows the marker, so the marker's text is dropped but its line break
        ' stays, which leaves an empty line in the expected text.
        Dim code As String = "MODE -d0.1 -f1" & Environment.NewLine & "($APROG_START_FLOW)" & Environment.NewLine & "*1 WAIT 1 -b" & Environment.NewLine
        Assert.Equal("MODE -d0.1 -f1" & Environment.NewLine & Environment.NewLine & "*1 WAIT 1 -b" & Environment.NewLine, ReplaceMainCode(code))
    End Sub

    <Fact>
    Public Sub AFlowCommandOnTheLastLineReplacesTheFlowMarker()
        ' The last line is Flow 30 without a line break, and its text takes the marker's place in
        ' the first line.
        Dim code As String = "($APROG_START_FLOW)" & Environment.NewLine & "*1 WAIT 1 -b" & Environment.NewLine & "Flow 30"
        Assert.Equal("Flow 30" & Environment.NewLine & "*1 WAIT 1 -b" & Environment.NewLine & "Flow 30", ReplaceMainCode(code))
    End Sub

End Class
