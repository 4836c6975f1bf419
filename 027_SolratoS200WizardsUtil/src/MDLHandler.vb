Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports System.Text

''' <summary>
''' Builds the complete MDL code by substituting the placeholder markers in the engine's
''' generated method.
''' </summary>
Public Class MDLHandler

    Private Const APPEND_LINES As String = "APPEND LINES"

    Private Const APROG_START_FLOW As String = "($APROG_START_FLOW)"

    Private Const FLOW As String = "Flow"

    Private Const RUN_PREPARATIONS_CODE As String = "($RUN_PREPARATIONS_CODE)"

    ''' <summary>
    ''' Each ($APROG_START_FLOW) marker is replaced by the text from the next "Flow" after it to
    ''' the end of that line. The Flow line itself stays. For example, "($APROG_START_FLOW) X"
    ''' followed by "Flow 1.5" becomes "Flow 1.5 X", with "Flow 1.5" still below. A marker with
    ''' no "Flow" after it is removed.
    ''' </summary>
    Private Shared Function ReplaceMDLAPROGFlowCode(ByVal mdlcode As StringBuilder) As StringBuilder
        Dim position As Integer
        Dim MDLCodeStr As String = mdlcode.ToString

        position = MDLCodeStr.IndexOf(APROG_START_FLOW)
        While position > -1
            Dim posFLOW As Integer = MDLCodeStr.IndexOf(FLOW, position + APROG_START_FLOW.Length)
            If posFLOW > -1 Then
                Dim lineEndSeq As Integer = MDLCodeStr.IndexOf(Environment.NewLine, posFLOW)
                If lineEndSeq = -1 Then
                    lineEndSeq = MDLCodeStr.Length
                End If
                Dim flowCode As String = MDLCodeStr.Substring(posFLOW, lineEndSeq - posFLOW)
                ' Replace APROG_START_FLOW with flow command
                mdlcode.Remove(position, APROG_START_FLOW.Length)
                mdlcode.Insert(position, flowCode)
                ' Inserting text shifts positions, so the search copy is rebuilt and the scan
                ' restarts from the top. The inserted text never holds the marker.
                MDLCodeStr = mdlcode.ToString
            Else
                ' No Flow follows, so the markers left are removed.
                mdlcode.Replace(APROG_START_FLOW, "")
                Exit While
            End If
            position = MDLCodeStr.IndexOf(APROG_START_FLOW)
        End While
        Return mdlcode
    End Function

    ''' <summary>
    ''' Every "APPEND LINES" marker is replaced by all pages the engine yields. If there are
    ''' none, the marker is simply removed.
    ''' </summary>
    Public Shared Sub ReplaceAppendLinesInMDLMethod(ByRef method As StringBuilder)
        Dim sbAppend As StringBuilder = Nothing
        Dim appendLines As String = Nothing

        Try
            sbAppend = New StringBuilder

            Dim mre As Solrato.MethodRun.Model.MethodRunEngine
            mre = Solrato.MethodRun.Model.MethodRunEngine.Instance
            ' Pages are fetched until an empty or null result, and each one is preceded by a
            ' newline.
            appendLines = mre.AppendLine(appendLines)
            If Not String.IsNullOrEmpty(appendLines) Then
                ' Only the first page gets the explanatory header.
                appendLines = Environment.NewLine & _
                "! ***** During run all subsequent lines are generated cycle by cycle using the 'APPEND LINES' functionality *****" & _
                Environment.NewLine & _
                Environment.NewLine & appendLines

                While Not String.IsNullOrEmpty(appendLines)

                    sbAppend.Append(Environment.NewLine & appendLines)

                    ' Reset it
                    appendLines = String.Empty

                    ' Get the next page of append lines
                    appendLines = mre.AppendLine(appendLines)
                End While
            End If

            method.Replace(APPEND_LINES, sbAppend.ToString)
            mre = Nothing
        Finally
            If sbAppend IsNot Nothing Then
                sbAppend = Nothing
            End If
        End Try
    End Sub

    Public Shared Function ReplaceMDLMainCode(ByVal mdlCode As StringBuilder, ByVal systemPreparationCode As String) As StringBuilder
        ' Replace systemPreparation code in method.
        mdlCode.Replace(RUN_PREPARATIONS_CODE, systemPreparationCode)

        ' Replace flow code. This must be the last code handling as the result
        ' could contain other artifacts, that must also be handled.
        Return ReplaceMDLAPROGFlowCode(mdlCode)
    End Function

    Public Shared Function GetCompleteMDLCode(ByVal wizardServiceObject As WizardService, ByVal dummyExperiment As MDLMethod) As String

        Dim mdlCode As StringBuilder = Solrato.MethodRun.Model.MethodRunEngine.Instance.RunMethod()

        ' Only regenerating the lines depends on Enabled. MethodLines is substituted either
        ' way.
        If wizardServiceObject.RunSettings.SystemPreparation.Enabled Then
            wizardServiceObject.RunSettings.SystemPreparation.PrepareMethodLinesAfterPositioning(dummyExperiment, wizardServiceObject.Wizard.RequiresHighDataSamplingRate)
        End If

        mdlCode = MDLHandler.ReplaceMDLMainCode(mdlCode, wizardServiceObject.RunSettings.SystemPreparation.MethodLines)
        ' Append lines are expanded after the preparation and flow substitution, so markers
        ' inside the appended text are not resolved.
        MDLHandler.ReplaceAppendLinesInMDLMethod(mdlCode)
        Solrato.MethodRun.Model.MethodRunEngine.Instance.ResetCurrentCycleInMethod()
        Return mdlCode.ToString()
    End Function
End Class
