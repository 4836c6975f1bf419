' Shows the help window, which closes when OK is clicked. Its load handler reports any pending
' Visual Basic error in a message box and then clears it.
Option Strict Off
Option Explicit On

''' <summary>
''' Help form displays the help information
''' </summary>
''' <remarks></remarks>
Friend Class helpFrm
    Inherits System.Windows.Forms.Form

	Private Sub Check4Error(ByVal szFunc As String)
		' A nonzero Err.Number counts as True, so the message is shown only when an error is
		' pending, and Err.Clear stops it from being reported twice.
		If Err.Number Then
			MsgBox("Unexpected error in, " & szFunc & " : " & CStr(Err.Number) & "  " & Err.Description, MsgBoxStyle.Critical, "Chip Calibration")
			Err.Clear()
		End If
	End Sub
	
	Private Sub helpFrm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Check4Error("helpFrm.Form_Load()")
		On Error Resume Next
		Check4Error("helpFrm.Form_Load(out)")
	End Sub
	
	Private Sub okBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles okBtn.Click
		Me.Close()
	End Sub
End Class
