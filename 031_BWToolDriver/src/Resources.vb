' Shows localized message boxes and returns localized strings from one resource set tied to the
' Resources class. Each public overload turns its enum id into a resource key with ToString and
' looks it up through the private GetString. Where the id is a parameter-taking kind, the text's
' placeholders are filled with String.Format. The result then goes to ControlSoftware.MessageBox,
' with or without a parent form. A missing key is logged as fatal and reported in its own error
' box, except through GetStringWithNoErrorCheck, which looks up silently.
Imports System.Resources
Imports System.Reflection
Imports Solrato.Framework
Imports log4net
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.ControlSoftware
Imports System.Windows.Forms


Public Class Resources
   ''' <summary>
   ''' Built from the declaring type, so lookups use resources whose base name is this class's full
   ''' name in this assembly; every wrapper shares this one manager.
   ''' </summary>
   Private Shared ReadOnly _resourceManager_st As New ResourceManager(MethodBase.GetCurrentMethod.DeclaringType)
   ''' <summary>
   ''' Used here only to record missing resource keys.
   ''' </summary>
   Private Shared ReadOnly _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType())

#Region "Wrappers for the display of error messages"

   ''' <summary>
   ''' The enum member's name is the resource key, so a member named Foo reads the string stored
   ''' under Foo. Buttons default to OK and the icon to Exclamation.
   ''' </summary>
   Public Shared Function MessageBox(ByVal resourceId As MessageResourceId, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(msg, buttons, icon)
   End Function

   ''' <summary>
   ''' The resource text is expected to hold a {0} placeholder; with text "Rack {0} empty" and
   ''' argument0 = 5 the box shows "Rack 5 empty".
   ''' </summary>
   Public Shared Function MessageBox(ByVal resourceId As OneParameterMessageResourceId, ByVal argument0 As Object, _
                                  Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                  Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(String.Format(msg, argument0), buttons, icon)
   End Function

   ''' <summary>
   ''' Same as the one-argument form, filling {0} and {1} in order.
   ''' </summary>
   Public Shared Function MessageBox(ByVal resourceId As TwoParameterMessageResourceId, _
                                     ByVal argument0 As Object, ByVal argument1 As Object, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(String.Format(msg, argument0, argument1), buttons, icon)
   End Function

   ''' <summary>
   ''' Fills {0}, {1} and {2} from the three arguments.
   ''' </summary>
   Public Shared Function MessageBox(ByVal resourceId As ThreeParameterMessageResourceId, _
                                     ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(String.Format(msg, argument0, argument1, argument2), buttons, icon)
   End Function

   ''' <summary>
   ''' These parent-taking overloads match the ones above but hand the given form to
   ''' ControlSoftware.MessageBox along with the text.
   ''' </summary>
   Public Shared Function MessageBox(ByVal parent As Form, ByVal resourceId As MessageResourceId, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(parent, msg, buttons, icon)
   End Function

   Public Shared Function MessageBox(ByVal parent As Form, ByVal resourceId As OneParameterMessageResourceId, _
                                     ByVal argument0 As Object, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(parent, String.Format(msg, argument0), buttons, icon)
   End Function

   Public Shared Function MessageBox(ByVal parent As Form, ByVal resourceId As TwoParameterMessageResourceId, _
                                     ByVal argument0 As Object, ByVal argument1 As Object, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(parent, String.Format(msg, argument0, argument1), buttons, icon)
   End Function

   Public Shared Function MessageBox(ByVal parent As Form, ByVal resourceId As ThreeParameterMessageResourceId, _
                                     ByVal argument0 As Object, ByVal argument1 As Object, _
                                     ByVal argument2 As Object, _
                                     Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                     Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult

      Dim msg As String = GetString(resourceId.ToString)
      Return ControlSoftware.MessageBox(parent, String.Format(msg, argument0, argument1, argument2), buttons, icon)
   End Function

   ''' <summary>
   ''' Central lookup behind every overload except GetStringWithNoErrorCheck. A missing key is
   ''' logged and shown in an error box naming the key and the manager's BaseName. Nothing is still
   ''' returned, so the caller carries on with no text.
   ''' </summary>
   Private Shared Function GetString(ByVal name As String) As String
      Dim value As String = _resourceManager_st.GetString(name)

      If value Is Nothing Then
         Dim msg As String = "Missing resource id '" & name & "' in " & _resourceManager_st.BaseName
         _log.Fatal(msg)
         ControlSoftware.MessageBox(msg, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If

      Return value
   End Function
#End Region

   ''' <summary>
   ''' Public entry for plain strings; it goes through the same missing-key logging and dialog as
   ''' the message boxes.
   ''' </summary>
   Public Shared Function GetString(ByVal id As StringResourceId) As String
      Return GetString(id.ToString)
   End Function

   ''' <summary>
   ''' Fetches the text with the missing-key check, then fills its {0} placeholder with argument0.
   ''' </summary>
   Public Shared Function GetString(ByVal id As OneParameterStringResourceId, ByVal argument0 As String) As String
      Dim str As String = GetString(id.ToString)
      Return String.Format(str, argument0)
   End Function

   ''' <summary>
   ''' Bypasses the private GetString, so a missing key yields Nothing with no log entry and no
   ''' dialog; callers must test for Nothing themselves.
   ''' </summary>
   Public Shared Function GetStringWithNoErrorCheck(ByVal id As StringResourceId) As String
      Return _resourceManager_st.GetString(id.ToString())
   End Function


End Class
