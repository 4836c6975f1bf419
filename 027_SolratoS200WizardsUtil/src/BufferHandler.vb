' Records on the wizard's run settings which buffer sits at each position, for the printout. The
' distinct buffer change values of all blocks are collected first, then the generic method
' settings BufferPos1 to BufferPos4 are mapped to positions A to D. Position A is taken whenever
' its setting is non-empty, while B, C and D are taken only if some block uses that letter.
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement
Imports System.Collections.Specialized

Public Class BufferHandler

    Public Shared Sub UpdateBufferSettingsForPrintout(ByVal wizardServiceItem As WizardService)
        Try
            Dim usedBuffers As New StringCollection
            Dim curBuffer As BlockAdapter
            With MethodManager.Instance
                For Each item As DictionaryEntry In .FetchAllBlocks()
                    curBuffer = .FetchBlockAdapter(CStr(item.Key))
                    ' StringCollection.Contains compares case-sensitively, so "b" does not count
                    ' as buffer B; blocks with values A, C, C give the set {A, C}, and B and D are
                    ' then skipped even when their settings are filled.
                    If Not usedBuffers.Contains(curBuffer.BufferChangeVAlue) Then usedBuffers.Add(curBuffer.BufferChangeVAlue)
                Next
                'Buffer A
                If .GenericMethodSettings.Contains("BufferPos1") Then
                    Dim tmp As GenericSetting = .GenericMethodSettings("BufferPos1")
                    If Not String.IsNullOrEmpty(tmp.Value) Then wizardServiceItem.RunSettings.SpecifyBufferInUse(BufferPosition.A, tmp.Value)
                End If

                'buffer B
                If usedBuffers.Contains("B") AndAlso .GenericMethodSettings.Contains("BufferPos2") Then
                    Dim tmp As GenericSetting = .GenericMethodSettings("BufferPos2")
                    If Not String.IsNullOrEmpty(tmp.Value) Then wizardServiceItem.RunSettings.SpecifyBufferInUse(BufferPosition.B, tmp.Value)
                End If

                'buffer C
                If usedBuffers.Contains("C") AndAlso .GenericMethodSettings.Contains("BufferPos3") Then
                    Dim tmp As GenericSetting = .GenericMethodSettings("BufferPos3")
                    If Not String.IsNullOrEmpty(tmp.Value) Then wizardServiceItem.RunSettings.SpecifyBufferInUse(BufferPosition.C, tmp.Value)
                End If

                'buffer D
                If usedBuffers.Contains("D") AndAlso .GenericMethodSettings.Contains("BufferPos4") Then
                    Dim tmp As GenericSetting = .GenericMethodSettings("BufferPos4")
                    If Not String.IsNullOrEmpty(tmp.Value) Then wizardServiceItem.RunSettings.SpecifyBufferInUse(BufferPosition.D, tmp.Value)
                End If

            End With
        Catch ex As Exception
            ' Errors are logged and swallowed, so positions already specified before the failure
            ' stay set on the run settings.
            ExceptionManagement.ExceptionManager.Instance.LogException(ex)
        End Try
    End Sub

End Class
