Imports System.IO
Imports System.Runtime.InteropServices

''' -----------------------------------------------------------------------------
''' <summary>
''' UserFriendly SaveFileDialog support changes. The UserFriendly changes to the necessary .NET base class
''' components needed to be unfortunately implemeted with calls to the API's for save file dialog
''' support only changed.
''' </summary>
''' <remarks>
''' <list type="bullet">
''' <item> This class is only meant to give to the Save File dialog box the necessary support for User-Friendly UI requirements. </item>
''' </list>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class SaveFileDialogAPI

#Region " Constants "

    ''' <summary>
    ''' The three constants below are not read anywhere in this file; their values are megabytes for
    ''' the two free-space warnings and characters for the path limit.
    ''' </summary>
    Public Const FREE_SPACE_ON_RESULT_DRIVE_WARNING_MB_VALUE As Integer = 1000
    Public Const FREE_SPACE_ON_TEMP_DRIVE_WARNING_MB_VALUE As Integer = 100
    Public Const ALLOWED_FILE_PATH_LENGHT As Integer = 240

#End Region

#Region "Private Definitions needed for API calls"

    'Whether API call default TestCreateFile is used or not
    Public NoTestFileCreate As Boolean = False

    Private Const OFN_ENABLEHOOK As Integer = &H20
    Private Const OFN_EXPLORER As Integer = &H80000
    Private Const OFN_FILEMUSTEXIST As Integer = &H1000
    Private Const OFN_HIDEREADONLY As Integer = &H4
    Private Const OFN_CREATEPROMPT As Integer = &H2000 'SFDBOX
    Private Const OFN_NOTESTFILECREATE As Integer = &H10000 'SFDBOX
    Private Const OFN_OVERWRITEPROMPT As Integer = &H2
    Private Const OFN_PATHMUSTEXIST As Integer = &H800
    Private Const OFN_NODEREFERENCELINKS As Integer = &H100000 'SFDBOX
    Private Const OFN_NOCHANGEDIR As Integer = &H8 'SFDBOX
    Private Const OFN_SHOWHELP As Integer = &H10 'SFDBOX
    Private Const OFN_NOVALIDATE As Integer = &H100 'SFDBOX
    Private Const OFN_ENABLESIZING As Integer = &H800000 'SFDBOX


    ''' <summary>
    ''' Auto selects the same character width as the CharSet.Auto structure, so the string fields
    ''' are marshaled to match the function.
    ''' </summary>
    Private Declare Auto Function GetSaveFileName Lib "Comdlg32.dll" (ByRef lpofn As OPENFILENAME) As Boolean

    Private Declare Function CommDlgExtendedError Lib "Comdlg32.dll" () As Integer

    ''' <summary>
    ''' Sequential layout means field order and types must follow the native OPENFILENAME exactly,
    ''' so do not reorder or insert fields.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Private Structure OPENFILENAME
        Public lStructSize As Integer
        Public hwndOwner As IntPtr
        Public hInstance As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrFilter As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrCustomFilter As String
        Public nMaxCustFilter As Integer
        Public nFilterIndex As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrFile As String
        Public nMaxFile As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrFileTitle As String
        Public nMaxFileTitle As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrInitialDir As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrTitle As String
        Public Flags As Integer
        Public nFileOffset As Short
        Public nFileExtension As Short
        <MarshalAs(UnmanagedType.LPTStr)> Public lpstrDefExt As String
        Public lCustData As Integer
        Public lpfnHook As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpTemplateName As String

        Public pvReserved As Integer
        Public dwReserved As Integer
        ''' <summary>
        ''' The trailing reserved fields and FlagsEx make Marshal.SizeOf report the extended
        ''' structure size written into lStructSize.
        ''' </summary>
        Public FlagsEx As Integer
    End Structure
#End Region

#Region " Public Shared methods "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''  Helper function to check file path length
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <returns>true if lenght smaller than ALLOWED_FILE_PATH_LENGHT ,false otherwise</returns>
    ''' -----------------------------------------------------------------------------
    Public Shared Function CheckFilePathLength(ByVal filePath As String) As Boolean

        ' A Nothing path counts as acceptable. The limit is inclusive: 240 characters passes and
        ' 241 fails.
        If Not IsNothing(filePath) AndAlso filePath.Length > ALLOWED_FILE_PATH_LENGHT Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region " Public non-shared methods "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Displays a common dialog with User Friendly changes: Adjusts Initial Directory
    '''     and does not check if file can be created at current location.
    ''' </summary>
    ''' <param name="parent">    </param>
    ''' <param name="usePropertiesFrom"></param>
    ''' <param name="fileOkHandler">               </param>
    ''' <returns>A DialogResult</returns>
    ''' <remarks>
    ''' The current directory is stored on entry and restored on exit.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function ShowDialog(ByVal parent As Form, _
                               ByVal usePropertiesFrom As System.Windows.Forms.SaveFileDialog, _
                               Optional ByVal fileOkHandler As System.ComponentModel.CancelEventHandler = Nothing) As DialogResult

        Dim parentWasEnabled As Boolean
        Dim dialogToPass As New Solrato.Windows.Forms.CloseableCommonDialog

        'Save current directory path                                   
        Dim savedDirectoryPath As String = String.Empty

        'Handles are used to create modal dialogs who ever launches this. If parent is a child form
        'dialogs go modeless so use the top level form for which this window is a child as a parent
        If parent.IsMdiChild Then
            ' Owning a dialog by an MDI child leaves it modeless, so the MDI parent is used as
            ' owner and is the form that gets disabled.
            parent = parent.MdiParent
        End If

        ' First disable underlying window and then open dialogBox
        ' The sequence is necessary to for the dialogBox to be modeless correctly on multimonitor system.

        ' Disable the owner
        parentWasEnabled = parent.Enabled

        'Set this to something thats not the same as parent's handle,
        'otherwise we get the infamous Invalid Stream Handle again.
        dialogToPass.StartPosition = FormStartPosition.CenterParent
        dialogToPass.StartPosition = FormStartPosition.Manual
        dialogToPass.Owner = parent
        ' Reading Handle creates the native window while Owner is the parent, so the window is
        ' owned by it. Owner is then cleared and only the handle is kept as hwndOwner.
        Dim temp As IntPtr = dialogToPass.Handle
        dialogToPass.Owner = Nothing

        'register the dialogToPass as the new latest dialog to be used as parent
        Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.Add(dialogToPass)

        Try

            ' Disable the top level window
            parent.Enabled = False

            ' Each pass rebuilds the structure from usePropertiesFrom, which by then holds the
            ' FileName written back on the previous pass. A rejected name therefore reappears in
            ' the reopened dialog.
            While True

                Dim openFileStruct As New OPENFILENAME
                With openFileStruct

                    Dim useSaveFileDialog As System.Windows.Forms.SaveFileDialog
                    useSaveFileDialog = usePropertiesFrom

                    ' Comdlg32 uses this size to identify the structure version, so it must be the
                    ' marshaled size, not a hand-counted value.
                    .lStructSize = Marshal.SizeOf(openFileStruct)
                    ' The API wants null-separated pairs ending in a double null. For example,
                    ' "Text|*.txt" becomes "Text\0*.txt\0", and the marshaler's terminator
                    ' supplies the second null.
                    .lpstrFilter = useSaveFileDialog.Filter.Replace("|", Chr(0)) + Chr(0)
                    ' The padding is the buffer the dialog writes the chosen path into. nMaxFile
                    ' counts it, so "a.csv" gives 5 + 512 = 517 characters.
                    .lpstrFile = useSaveFileDialog.FileName + New String(Chr(0), 512)
                    .nMaxFile = .lpstrFile.Length
                    .lpstrFileTitle = useSaveFileDialog.FileName + New String(Chr(0), 512)
                    .nMaxFileTitle = .lpstrFileTitle.Length
                    .lpstrTitle = useSaveFileDialog.Title
                    .lpstrDefExt = useSaveFileDialog.DefaultExt
                    .hwndOwner = dialogToPass.Handle
                    ' Explorer style and resizing are always on; each SaveFileDialog property
                    ' below adds one flag.
                    .Flags = OFN_ENABLESIZING Or OFN_EXPLORER

                    If useSaveFileDialog.CheckPathExists Then .Flags = .Flags Or OFN_PATHMUSTEXIST
                    If useSaveFileDialog.CheckFileExists Then .Flags = .Flags Or OFN_FILEMUSTEXIST
                    If useSaveFileDialog.OverwritePrompt Then .Flags = .Flags Or OFN_OVERWRITEPROMPT
                    If useSaveFileDialog.CreatePrompt Then .Flags = .Flags Or OFN_CREATEPROMPT
                    ' DereferenceLinks and ValidateNames are inverted: only a False value sets the
                    ' matching "NO" flag.
                    If useSaveFileDialog.DereferenceLinks = False Then .Flags = .Flags Or OFN_NODEREFERENCELINKS
                    If useSaveFileDialog.RestoreDirectory Then .Flags = .Flags Or OFN_NOCHANGEDIR
                    If useSaveFileDialog.ShowHelp Then .Flags = .Flags Or OFN_SHOWHELP
                    If useSaveFileDialog.ValidateNames = False Then .Flags = .Flags Or OFN_NOVALIDATE

                    ' Both the API and SaveFileDialog count FilterIndex from 1.
                    .nFilterIndex = useSaveFileDialog.FilterIndex

                    'SFDBOX start special code changes
                    'Initial directory is kept separately from FileName for us due to the User-Friendly requirements
                    .lpstrInitialDir = useSaveFileDialog.InitialDirectory

                    useSaveFileDialog = Nothing

                    ' With this flag the dialog does not create and delete a test file to check
                    ' that the chosen location is writable.
                    If NoTestFileCreate Then
                        .Flags = .Flags Or OFN_NOTESTFILECREATE
                    End If

                    'remember current directory                                   
                    savedDirectoryPath = Directory.GetCurrentDirectory()
                    'Set the current directory to initial directory, need to do this because of Save_button, otherwise
                    'the dialogbox will accept anything(it is using 'current directoy').
                    'An empty or missing initial directory leaves the current directory as it is.
                    If Directory.Exists(usePropertiesFrom.InitialDirectory) Then Directory.SetCurrentDirectory(usePropertiesFrom.InitialDirectory)

                End With

                ' False means either cancel or failure; CommDlgExtendedError returns 0 for a plain
                ' cancel.
                Dim saved As Boolean, errorNumber As Integer
                Try
                    saved = GetSaveFileName(openFileStruct)
                    If Not saved Then errorNumber = CommDlgExtendedError()
                Catch ex As DllNotFoundException
                    ' comdlg32 is absent under Mono: the .NET SaveFileDialog shows the dialog with
                    ' the same properties, owned by dialogToPass, and its choice is taken instead.
                    saved = usePropertiesFrom.ShowDialog(dialogToPass) = System.Windows.Forms.DialogResult.OK
                    openFileStruct.lpstrFile = usePropertiesFrom.FileName
                End Try
                If Not saved Then

                    'Error number is specified MSDN for CommDlgExtendedError, it is set to 0
                    'if the dialog box was cancelled. In this case we use the variable "Result" to check.
                    'Per design, Abort button sets this variable to 'System.Windows.Forms.DialogResult.Abort' and
                    'Cancel sets it to system.Windows.Forms.DialogResult.Cancel.
                    If dialogToPass.DialogResult = System.Windows.Forms.DialogResult.Abort Then
                        Return DialogResult.Abort
                    ElseIf errorNumber <> 0 Then
                        ' The extended error code is carried as the exception's only string
                        ' argument.
                        Throw New SharedModulesException(SharedModulesExceptionType.SaveFileDialogError, New String() {errorNumber.ToString()})
                    Else
                        Return System.Windows.Forms.DialogResult.Cancel
                    End If

                End If

                'update original control usePropertiesFrom
                With usePropertiesFrom
                    'there is no Property on usePropertiesFrom to set FileName so use variable.
                    'The same trick is being used to get the file
                    .FileName = openFileStruct.lpstrFile

                    'since we don't use a filter (ignored) there is no need to
                    'check when the user chooses a filter to pass to ValidateDefaultExt
                    'version of AddExtension SFDBox
                    If .AddExtension AndAlso Not System.IO.Path.HasExtension(.FileName) Then
                        ' "run1" with DefaultExt "csv" or ".csv" both become "run1.csv". A name
                        ' that already has an extension is left unchanged.
                        If Not .DefaultExt.StartsWith(".") Then
                            .FileName += "."
                        End If
                        .FileName += .DefaultExt
                    End If

                End With

                ' If the caller wants to the permit user to specify a new name (Save As) we put the Save As
                ' dialog box in a While and the FileOk event will receive feedback from us whether we can live
                ' with the specified name or not.
                If fileOkHandler IsNot Nothing Then
                    ' The handler receives usePropertiesFrom, which already holds the new
                    ' FileName. Setting Cancel reopens the dialog instead of returning.
                    Dim e As New System.ComponentModel.CancelEventArgs(False)
                    fileOkHandler.Invoke(usePropertiesFrom, e)
                    If e.Cancel Then
                        Continue While
                    End If
                End If

                Exit While
            End While

            ' Assigning to the function name sets the return value; the Finally block still runs
            ' afterwards.
            ShowDialog = System.Windows.Forms.DialogResult.OK

        Finally
            'Change current directory back
            If Not String.IsNullOrEmpty(savedDirectoryPath) AndAlso Directory.Exists(savedDirectoryPath) Then
                Directory.SetCurrentDirectory(savedDirectoryPath)
            End If
            ' This restores the Enabled value read before disabling, so a parent that was already
            ' disabled stays disabled.
            parent.Enabled = parentWasEnabled
            parent.RemoveOwnedForm(dialogToPass)

            dialogToPass.Owner = Nothing

            'some more bookkeeping for DialogBoxManager logic (bring forms to front)
            Solrato.Windows.Forms.DialogBoxManager.Instance.FormsCollection.Remove(dialogToPass)

            ' The window created only to supply hwndOwner is closed on every exit path, including
            ' an exception or Abort.
            dialogToPass.Close()
        End Try


    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Displays a dialog box asking the user to select a location and file name to save to.
    ''' Adjusts Initial Directory and does not check if file can be created at location.
    ''' This is only done if NoTestFileCreate set to true. Otherwise usual file open dialog
    ''' behavior. (unlike CreatePrompt property)
    ''' </summary>
    ''' <param name="parent">    </param>
    ''' <param name="useSaveFileDialog">         </param>
    ''' <param name="fileOkHandler">             </param>
    ''' <returns>
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function ShowAPIDialogIfNecessary(ByVal parent As Form, _
                                             ByVal useSaveFileDialog As System.Windows.Forms.SaveFileDialog, _
                                             Optional ByVal fileOkHandler As System.ComponentModel.CancelEventHandler = Nothing) As System.Windows.Forms.DialogResult

        ' Only NoTestFileCreate routes to the native API call; otherwise the managed dialog is
        ' used.
        If NoTestFileCreate Then
            Return ShowDialog(parent, useSaveFileDialog, fileOkHandler)
        End If

        'Do this the usual way, API call has no fileOK handler
        If fileOkHandler IsNot Nothing Then
            ' The handler is attached only for this call and removed in Finally, so repeated calls
            ' do not stack handlers on the same dialog.
            AddHandler useSaveFileDialog.FileOk, fileOkHandler
        End If

        Try
            If Solrato.Windows.Forms.CloseableCommonDialog.ShowCommonDialog(parent, useSaveFileDialog) <> System.Windows.Forms.DialogResult.OK Then
                ' Every result other than OK, including Abort, is reported to the caller as
                ' Cancel.
                Return System.Windows.Forms.DialogResult.Cancel
            End If
        Finally
            If fileOkHandler IsNot Nothing Then
                RemoveHandler useSaveFileDialog.FileOk, fileOkHandler
            End If
        End Try

        Return System.Windows.Forms.DialogResult.OK

    End Function


#End Region

End Class
