' Supplies the localized label strings for the standard button layouts used by MessageDialogBox.
' The shared constructor loads each string from ApplicationResources once, keyed by
' ButtonResourceId. GetButtonString then hands out the cached value, which CreateButtons splits on
' '|' into button labels.
Option Explicit On 

Imports System.Text
Imports System.Collections.Generic
Imports Solrato.S200.Control.InstrumentManagement

'''<summary>
'''Specifies the button layout and label for a buttons in a message
'''box.
'''</summary>
Friend Enum ButtonResourceId
  ''' <summary>
  ''' Each member is also passed as the key to ApplicationResources.GetString, so changing members
  ''' changes which strings are loaded.
  ''' </summary>
  AbortRetryIgnore
  OK
  OKCancel
  RetryCancel
  YesNoCancel
  YesNo
  Help
End Enum

''' <summary>
''' Collects list of button string used in BSaffects and method editor proc.
''' </summary>
Friend Class MyMessageBox
  Inherits MessageDialogBox

  Shared AbortRetryIgnoreString As String
  Shared OKString As String
  Shared OKCancelString As String
  Shared RetryCancelString As String
  Shared YesNoCancelString As String
  Shared YesNoString As String
  Shared HelpString As String

  ' Set button names at load time.
  Shared Sub New()
    ' Runs once, before the first use of GetButtonString.
    AbortRetryIgnoreString = ApplicationResources.GetString(ButtonResourceId.AbortRetryIgnore)
    OKString = ApplicationResources.GetString(ButtonResourceId.OK)
    OKCancelString = ApplicationResources.GetString(ButtonResourceId.OKCancel)
    RetryCancelString = ApplicationResources.GetString(ButtonResourceId.RetryCancel)
    YesNoCancelString = ApplicationResources.GetString(ButtonResourceId.YesNoCancel)
    YesNoString = ApplicationResources.GetString(ButtonResourceId.YesNo)
    HelpString = ApplicationResources.GetString(ButtonResourceId.Help)
  End Sub

  ''' <summary>
  ''' Returns Nothing for values outside the enum. CreateButtons calls Split on the result directly.
  ''' </summary>
  Friend Shared Function GetButtonString(ByVal buttonResourceId As ButtonResourceId) As String
    Select Case buttonResourceId
      Case ButtonResourceId.AbortRetryIgnore : Return AbortRetryIgnoreString
      Case ButtonResourceId.OK : Return OKString
      Case ButtonResourceId.OKCancel : Return OKCancelString
      Case ButtonResourceId.RetryCancel : Return RetryCancelString
      Case ButtonResourceId.YesNo : Return YesNoString
      Case ButtonResourceId.YesNoCancel : Return YesNoCancelString
      Case ButtonResourceId.Help : Return HelpString
      Case Else : Return Nothing
    End Select
  End Function

End Class
