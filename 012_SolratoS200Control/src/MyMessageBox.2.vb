' Shows localized message boxes whose text comes from this class's resources, keyed by the name of
' a message or button enum member. Which resource id enum a Show overload takes depends on how
' many format arguments the message needs. The overload fills the placeholders with String.Format
' and hands the text to a private Show, which either asks MessageDialogBox for its abort reply or
' shows a real box. Overloads without a parent form use DialogBoxManager.Instance.GetTopForm as
' the owner. ShowCustomMessageBox also takes its button captions from resources and returns the
' Integer given by MessageDialogBox.CustomMessageBox.
Imports Solrato.Windows.Forms
Public NotInheritable Class MyMessageBox
    ''' <summary>
    ''' Resources are looked up under the declaring type, MyMessageBox. A missing id goes through
    ''' MyResourceManager.GetString, which yields "#" plus the id name instead of Nothing.
    ''' </summary>
    Private Shared ReadOnly _resourceManager_st As New MyResourceManager(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType)
    Private Shared ReadOnly _log As log4net.ILog = LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal resourceId As MessageResourceId, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        ' The enum member's name is the resource key, and the owner is whatever form
        ' DialogBoxManager reports as topmost at the moment of the call.
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Return MyMessageBox.Show(DialogBoxManager.Instance.GetTopForm, text, buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal resourceId As OneParameterMessageResourceId, ByVal argument0 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        ' The resource text holds a {0} placeholder, so a text such as "Cannot open {0}" with
        ' argument0 "a.txt" becomes "Cannot open a.txt". A missing-resource text like "#Id" has no
        ' placeholder, so the argument simply does not appear.
        Return MyMessageBox.Show(DialogBoxManager.Instance.GetTopForm, String.Format(text, argument0), buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal resourceId As TwoParameterMessageResourceId, ByVal argument0 As Object, ByVal argument1 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        ' The enum type ties the id to two placeholders, {0} and {1}; a resource text containing
        ' {2} would make String.Format throw a FormatException.
        Return MyMessageBox.Show(DialogBoxManager.Instance.GetTopForm, String.Format(text, argument0, argument1), buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal resourceId As ThreeParameterMessageResourceId, ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        ' Three arguments fill {0} through {2}.
        Return MyMessageBox.Show(DialogBoxManager.Instance.GetTopForm, String.Format(text, argument0, argument1, argument2), buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal parent As Form, ByVal resourceId As MessageResourceId, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        ' Overloads that take a parent use it as the owner instead of the top form.
        Return MyMessageBox.Show(parent, text, buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal parent As Form, ByVal resourceId As OneParameterMessageResourceId, ByVal argument0 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Return MyMessageBox.Show(parent, String.Format(text, argument0), buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal parent As Form, ByVal resourceId As TwoParameterMessageResourceId, ByVal argument0 As Object, ByVal argument1 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Return MyMessageBox.Show(parent, String.Format(text, argument0, argument1), buttons, icon)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function Show(ByVal parent As Form, ByVal resourceId As ThreeParameterMessageResourceId, ByVal argument0 As Object, ByVal argument1 As Object, ByVal argument2 As Object, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Return MyMessageBox.Show(parent, String.Format(text, argument0, argument1, argument2), buttons, icon)
    End Function


    ''' <summary>
    ''' Button captions come from a single resource string chosen by buttonsId. The three indexes
    ''' are passed unchanged to MessageDialogBox.CustomMessageBox as the default, cancel and abort
    ''' button indexes, and its Integer result is returned.
    ''' </summary>
    Public Shared Function ShowCustomMessageBox(ByVal resourceId As MessageResourceId, ByVal buttonsId As ButtonResourceId, ByVal defaultButtonIndex As Integer, ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As Integer
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Dim buttonsString As String = _resourceManager_st.GetString(buttonsId.ToString)
        Return MessageDialogBox.CustomMessageBox(DialogBoxManager.Instance.GetTopForm, text, buttonsString, icon, defaultButtonIndex, cancelButtonIndex, abortButtonIndex)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function ShowCustomMessageBox(ByVal parent As Form, ByVal resourceId As MessageResourceId, ByVal buttonsId As ButtonResourceId, ByVal defaultButtonIndex As Integer, ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As Integer
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Dim buttonsString As String = _resourceManager_st.GetString(buttonsId.ToString)
        Return MessageDialogBox.CustomMessageBox(parent, text, buttonsString, icon, defaultButtonIndex, cancelButtonIndex, abortButtonIndex)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function ShowCustomMessageBox(ByVal parent As Form, ByVal resourceId As MessageResourceId, ByVal buttonsId As ButtonResourceId, ByVal defaultButtonIndex As Integer, ByVal cancelButtonIndex As Integer, ByVal abortButtonIndex As Integer, ByVal helpTopic As HelpTopics, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As Integer
        Dim text As String = _resourceManager_st.GetString(resourceId.ToString)
        Dim buttonsString As String = _resourceManager_st.GetString(buttonsId.ToString)
        ' The help topic is passed by its enum member name.
        Return MessageDialogBox.CustomMessageBox(parent, text, buttonsString, icon, defaultButtonIndex, cancelButtonIndex, abortButtonIndex, helpTopic.ToString)
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Shared Function GetButtonString(ByVal resourceId As ButtonResourceId) As String
        ' Returns the caption string for a ButtonResourceId, with the same missing-resource
        ' handling as the message texts.
        Return _resourceManager_st.GetString(resourceId.ToString)
    End Function

    '-----------------------------------------------------------------------------------------------
    Private Shared Function Show(ByVal parent As Form, ByVal text As String, Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Exclamation) As DialogResult
        Dim result As DialogResult
        ' While AbortManager reports Aborting, no box is shown and the reply comes from
        ' MessageDialogBox.GetAbortReply for the given buttons. Callers therefore still get a
        ' DialogResult without waiting on the user.
        If AbortManager.Aborting Then
            result = MessageDialogBox.GetAbortReply(buttons)
        Else
            result = MessageDialogBox.MessageBox(parent, text, buttons, icon)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Private, so the class cannot be instantiated and only its shared members are used.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
