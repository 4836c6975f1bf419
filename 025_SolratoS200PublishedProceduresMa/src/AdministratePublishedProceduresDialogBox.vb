' Shows a modal browser over a published-procedures folder tree, used either to pick a procedure
' to run or to administrate procedures and folders. DoModal builds the form, makes sure the root
' folder exists, sets up the buttons for the chosen style, shows the form and hands back the
' chosen RunProcedureItem. Navigation state is a stack of sub-folder names under the root.
' GetCurrentDirectory turns that stack into a path, UpdatePublishedProceduresListView rebuilds the
' path combo box and the list from disk, and UpdateUserInterface then refreshes the button states.
' List items whose Tag is Nothing are folders, items tagged with a RunProcedureItem are .bpp
' procedure files, and most handlers branch on that difference.
Option Explicit On 

Imports System.IO
Imports Solrato.ExceptionManagement
Imports Solrato.MessageManagement
Imports Solrato.Windows.Forms
Imports Solrato.S200.SharedModules

'''<summary>
''' Lets the user administrates the Published Procedures
''' </summary>
Friend Class AdministratePublishedProceduresDialogBox
    Inherits Solrato.Windows.Forms.CloseableBaseForm

#Region "Members"

    'Stores the dialog style so that it can be used when the help button is pressed.
    Dim _dialogStyle As PublishedProcedureDialogStyle

    'Stores the selected runProcedure
    Dim _runProcedure As RunProcedureItem

    'Stores the directories used to open Published Procedure files and find
    'Procedure Templates and Run Templates from.
    Dim _publishedProceduresDirectory As String
    ''' <summary>
    ''' The templates directory is not read here; it is only passed on to the new, versions and
    ''' details child dialogs.
    ''' </summary>
    Dim _templatesDirectory As String

    'Collection for keeping track of the current folder offset, i.e.
    'the sub folder that's being viewed.
    Dim _currentFolderOffset As New Stack()

    'Indicating when the list view is being updated, in which case
    'we need to temporary disable the result of events triggered internally
    'in the applicaiton.
    Dim _updating As Boolean = False

    ''' <summary>
    ''' The special case when the runner is a restricted user.
    ''' </summary>
    Dim _isRestrictedUser As Boolean

#End Region

    ''' <summary>
    ''' Chooses which buttons are shown and which help topic opens: Run lets the user start a
    ''' procedure, while Administrate allows opening, creating and renaming.
    ''' </summary>
    Friend Enum PublishedProcedureDialogStyle
        Run
        Administrate
    End Enum

    '''<summary>
    ''' Prevents a default instance of the <see cref="AdministratePublishedProceduresDialogBox"/> class from being created.
    ''' </summary>
    Private Sub New()
        ' The constructor is private, so DoModal is the only way to create and configure an
        ' instance.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Implementation"


    '''<summary>
    ''' Opens up the Administrate Published Procedure Dialog
    ''' </summary>
    ''' <param name="parent">The parent form</param>
    ''' <param name="dialogStyle">Dialog style</param><br></br>
    ''' <param name="publishedProceduresDirectory">The published procedure directory to start from</param><br></br>
    ''' <param name="templatesDirectory">The directory where procedure templates and tasks reside</param><br></br>
    ''' <param name="runProcedure">The Run Procedure getting the information of the selected procedure</param>
    Friend Shared Function DoModal(ByVal parent As Form, _
            ByVal dialogStyle As PublishedProcedureDialogStyle, _
         ByVal publishedProceduresDirectory As String, _
         ByVal templatesDirectory As String, _
         ByRef runProcedure As RunProcedureItem, _
          Optional ByVal isRestrictedUser As Boolean = False) As DialogResult

        ' Any unexpected exception while setting up or showing the dialog is reported to the
        ' parent, and the function falls through to return Cancel.
        Try

            ' The Using block disposes the form once the modal loop ends, after its result fields
            ' have been read.
            Using dialogBox As New AdministratePublishedProceduresDialogBox()

            'Stores the dialogStyle so that it can be used when
            'the help button is clicked.
            dialogBox._dialogStyle = dialogStyle
            ' The restricted-user flag is only forwarded to the details dialog opened from the Run
            ' style.
            dialogBox._isRestrictedUser = isRestrictedUser

            ' A missing root folder is created on the spot, so the list always has a real
            ' directory to enumerate.
            Dim pubProcDirectoryInfo As DirectoryInfo = New DirectoryInfo(publishedProceduresDirectory)
            If Not pubProcDirectoryInfo.Exists Then
                Try
                    Directory.CreateDirectory(publishedProceduresDirectory)
                Catch ex As Exception
                    MessageDialogBox.ShowDialog(parent, "The published procedures folder (" & publishedProceduresDirectory & ")" & Environment.NewLine & "does not exist.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' When the root folder cannot be created, the dialog is never shown and
                    ' runProcedure keeps whatever value the caller passed in.
                    Return DialogResult.Cancel
                End Try
            End If

            dialogBox._publishedProceduresDirectory = publishedProceduresDirectory
            dialogBox._templatesDirectory = templatesDirectory

            ' Setup forms so that they reflect the dialog style and purpose
            dialogBox.InitializeDialog(dialogStyle)

            dialogBox.Icon = parent.Icon
            ' ShowDialog blocks until the start button sets DialogResult or the user closes the
            ' form.
            dialogBox.ShowDialog(parent)

            ' _runProcedure is only assigned by a successful start, so in the Administrate style,
            ' or after a cancel, the caller gets Nothing.
            runProcedure = dialogBox._runProcedure
            Return dialogBox.DialogResult
            End Using
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(parent, ex)
        End Try
        ' This line is reached only through the outer Catch, because the Using block returns on
        ' every other path.
        Return DialogResult.Cancel
    End Function


    ''' <summary>
    ''' Style-specific buttons are both hidden and disabled, so only one set of buttons is usable at
    ''' a time.
    ''' </summary>
    Private Sub InitializeDialog(ByVal dialogStyle As PublishedProcedureDialogStyle)
        ' Setup forms so that they reflect the current runopen/administrate state
        _openPublishedProcedureButton.Enabled = (dialogStyle = PublishedProcedureDialogStyle.Administrate)
        _openPublishedProcedureButton.Visible = (dialogStyle = PublishedProcedureDialogStyle.Administrate)
        _newPublishedProcedureButton.Enabled = (dialogStyle = PublishedProcedureDialogStyle.Administrate)
        _newPublishedProcedureButton.Visible = (dialogStyle = PublishedProcedureDialogStyle.Administrate)

        _detailsButton.Enabled = (dialogStyle = PublishedProcedureDialogStyle.Run)
        _detailsButton.Visible = (dialogStyle = PublishedProcedureDialogStyle.Run)
        ' The Run-style buttons take over the screen positions of the Administrate-style buttons:
        ' details sits where new was, and start sits where open was.
        _detailsButton.Left = _newPublishedProcedureButton.Left
        _detailsButton.Top = _newPublishedProcedureButton.Top

        _startButton.Enabled = (dialogStyle = PublishedProcedureDialogStyle.Run)
        _startButton.Visible = (dialogStyle = PublishedProcedureDialogStyle.Run)
        _startButton.Left = _openPublishedProcedureButton.Left
        _startButton.Top = _openPublishedProcedureButton.Top

        If dialogStyle = PublishedProcedureDialogStyle.Run Then
            ' AcceptButton makes the Enter key trigger start in the Run style and open in the
            ' Administrate style.
            AcceptButton = _startButton
        Else
            AcceptButton = _openPublishedProcedureButton
        End If

        _newFolderButton.Enabled = (dialogStyle = PublishedProcedureDialogStyle.Administrate)
        _newFolderButton.Visible = (dialogStyle = PublishedProcedureDialogStyle.Administrate)

        ' Renaming in place is only possible in the Administrate style; BeforeLabelEdit further
        ' limits it to folders.
        _publishedProceduresListView.LabelEdit = (dialogStyle = PublishedProcedureDialogStyle.Administrate)

        ' Fills the list for the root folder, since the folder stack is still empty at this point.
        UpdatePublishedProceduresListView()
    End Sub

    ''' <summary>
    ''' Opens a new published procedure folder.
    ''' If an invalid folder name ("..") is sent in the code
    ''' will try and select parent folder to current dir
    ''' </summary>
    ''' <param name="folderName">Name of the folder to select</param>
    Private Sub OpenFolder(ByVal folderName As String)
        ' ".." moves up one level by popping the deepest folder; at the root there is nothing to
        ' pop, so it returns without reloading the list.
        If folderName = ".." Then
            If _currentFolderOffset.Count <> 0 Then
                _currentFolderOffset.Pop()
            Else
                Return
            End If
        Else
            ' Any other name is treated as a sub-folder of the current directory and becomes the
            ' new deepest level.
            _currentFolderOffset.Push(folderName)
        End If

        UpdatePublishedProceduresListView()
    End Sub

    ''' <summary>
    ''' Creates a new folder at the current path
    ''' </summary>
    Private Sub NewFolder()
        Dim folderName As String = Nothing

        ' The new folder is created inside the folder currently being viewed; the name the dialog
        ' returns is not used, since the list is reloaded from disk.
        Dim result As DialogResult = NewFolderDialogBox.DoModal(Me, GetCurrentDirectory, folderName)

        If result = DialogResult.OK Then
            UpdatePublishedProceduresListView()
        End If
    End Sub

    ''' <summary>
    ''' Starts renaming of a folder or file
    ''' </summary>
    ''' <param name="folder">The folder that should be renamed</param>
    Private Sub RenameItem(ByVal folder As String)
        ' Only works in the Administrate style. It matches the visible text case-insensitively and
        ' starts editing only the first match.
        If _publishedProceduresListView.LabelEdit Then
            For Each it As ListViewItem In _publishedProceduresListView.Items
                If it.Text.ToUpper = folder.ToUpper Then
                    it.BeginEdit()
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the current directory
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCurrentDirectory() As String
        ' A Stack enumerates from the top, which is the deepest folder, so each name is put in
        ' front of the path built so far. With "A" pushed and then "B", the loop gives "B" and
        ' then "A\B".
        Dim currentPath As String = ""
        For Each folder As String In _currentFolderOffset
            currentPath = Path.Combine(folder, currentPath)
        Next
        ' With an empty stack, currentPath stays empty and the result is the root directory
        ' itself.
        Return Path.Combine(_publishedProceduresDirectory, currentPath)
    End Function

    ''' <summary>
    ''' Updates the Published Procedures Listview with valid procedures
    ''' </summary>
    Private Sub UpdatePublishedProceduresListView()
        ' Both controls are emptied before the guarded section, so a failed reload still leaves no
        ' stale entries.
        _publishedProceduresListView.Items.Clear()
        _pathComboBox.Items.Clear()
        Try
            ' While _updating is True, _pathComboBox_SelectedIndexChanged ignores the selection
            ' changes made below; otherwise it would rebuild the stack and reload the list again.
            _updating = True

            Dim folder As String

            ' Inserting each name at index 0 while the stack yields the deepest name first leaves
            ' the names ordered from the shallowest to the deepest. With "A" pushed and then "B",
            ' the result is [A, B].
            For Each folder In _currentFolderOffset
                _pathComboBox.Items.Insert(0, folder)
            Next

            Dim currentDirectory As String = GetCurrentDirectory()

            ' The root's own folder name is put in front, giving [root, A, B], so the item index
            ' equals the folder depth.
            _pathComboBox.Items.Insert(0, Path.GetFileName(_publishedProceduresDirectory))
            ' Selects the last entry, which is the folder being viewed (index 2 in the example
            ' above).
            _pathComboBox.SelectedIndex = _pathComboBox.Items.Count - 1

            _publishedProceduresListView.BeginUpdate()

            ' Sub-folders are added first, with image 0 and no Tag; a Nothing Tag is what marks an
            ' item as a folder everywhere else.
            For Each dir As String In Directory.GetDirectories(currentDirectory)
                _publishedProceduresListView.Items.Add(Path.GetFileName(dir), 0)
            Next


            Dim fileName As String
            ' Only *.bpp files are opened as published procedures; all other files are ignored.
            For Each fileName In Directory.GetFiles(currentDirectory, "*.bpp")

                Dim publishedProcedureItem As New PublishedProcedureItem()


                Dim listItem As ListViewItem = Nothing
                Try
                    ' If Open throws, listItem stays Nothing, so a file that cannot be read never
                    ' appears in the list.
                    publishedProcedureItem.Open(fileName, False)
                    ' The item is created with the file name and image 2, and then its text is
                    ' replaced by the procedure's own name.
                    listItem = _publishedProceduresListView.Items.Add(Path.GetFileName(fileName), 2)

                    listItem.Text = publishedProcedureItem.Name

                    ' The Tag records the procedure together with its active version;
                    ' _startButton_Click later reads that version as SelectedVersion.
                    listItem.Tag = New RunProcedureItem(publishedProcedureItem, publishedProcedureItem.ActiveVersion)
                    Dim shownVersion As PublishedProcedureVersionItem

                    shownVersion = publishedProcedureItem.ActiveVersion

                    ' The columns show the active version if there is one, otherwise the next
                    ' approved version, otherwise the last cancelled version.
                    If shownVersion Is Nothing Then
                        shownVersion = publishedProcedureItem.GetNextApprovedVersion()


                        If shownVersion Is Nothing Then
                            shownVersion = publishedProcedureItem.GetLastCancelledVersion()
                        End If
                    End If


                    InitializeListViewItem(listItem, shownVersion)


                Catch ex As PublishedProcedureManagementException
                    ' Known management errors get a short message naming the file, and the loop
                    ' carries on with the next file.
                    If ex.Type = PublishedProcedureManagementExceptionType.HashKeyDoNoMatch Then
                        MessageBox.Show("The file """ & fileName & """ is corrupt and cannot be opened as a published procedure file", "Solrato", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else

                        If ex.Type = PublishedProcedureManagementExceptionType.FileOpenError Then
                            MessageBox.Show("The file """ & fileName & """ is not a published procedure file", "Solrato", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Else
                            ExceptionManager.Instance.ShowDialog(Me, ex)
                        End If
                    End If
                Catch ex As Exception
                    ExceptionManager.Instance.ShowDialog(Me, ex)
                Finally
                    ' Setting the Tag again after any exception keeps a partly filled item tagged
                    ' as a procedure, so it is not mistaken for a folder.
                    If Not listItem Is Nothing Then
                        listItem.Tag = New RunProcedureItem(publishedProcedureItem, publishedProcedureItem.ActiveVersion)
                    End If
                End Try


            Next


        Catch ex As Exception
            ' A failure while reading a directory is only reported at the root; in a sub-folder
            ' the dialog quietly moves up one level instead.
            If _currentFolderOffset.Count = 0 Then
                ExceptionManager.Instance.ShowDialog(Me, ex)
            End If
            ' This call recurses through OpenFolder into this method for the parent folder. At the
            ' root, OpenFolder returns at once and the list stays empty.
            OpenFolder("..")
        Finally
            ' EndUpdate balances BeginUpdate, and the button states are refreshed whether or not
            ' loading succeeded.
            _publishedProceduresListView.EndUpdate()
            _updating = False
            UpdateUserInterface()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the userinterface based on the the actions etc.
    ''' Since it's possible to do 2 things at once
    ''' Eg. it's possible to open a folder and retrigger a menu
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateUserInterface()
        ' These buttons are only enabled here, never made visible, so buttons hidden by
        ' InitializeDialog stay hidden.
        _newFolderButton.Enabled = True
        _upOneLevelButton.Enabled = (_currentFolderOffset.Count > 0)
        ' Details needs a selected procedure, because a folder item has no RunProcedureItem to
        ' show.
        _detailsButton.Enabled = (_publishedProceduresListView.SelectedItems.Count > 0) AndAlso _
                        (_publishedProceduresListView.SelectedItems(0).Tag IsNot Nothing)
        ' Open and start accept folders as well, since both handlers navigate into a selected
        ' folder.
        _openPublishedProcedureButton.Enabled = (_publishedProceduresListView.SelectedItems.Count > 0)

        _startButton.Enabled = (_publishedProceduresListView.SelectedItems.Count > 0)
    End Sub

    Private Sub InitializeListViewItem(ByVal listItem As ListViewItem, ByVal shownVersion As PublishedProcedureVersionItem)
        ' Every branch adds seven subitems in the column order status, run template, evaluation
        ' template, published by, version, effective date, published date. A cancelled version
        ' fills only status, publisher and published date and leaves blanks elsewhere so the
        ' columns stay aligned.
        If shownVersion.Status = PublishedProcedureVersionStatus.Canceled Then
            listItem.SubItems.Add(shownVersion.Status.ToString())
            listItem.SubItems.Add("")
            listItem.SubItems.Add("")
            listItem.SubItems.Add(shownVersion.PublishedBy)
            listItem.SubItems.Add("")
            listItem.SubItems.Add("")
            listItem.SubItems.Add(shownVersion.PublishedDate.ToShortDateString())
        Else
            listItem.SubItems.Add(shownVersion.Status.ToString())
            If Not shownVersion.RunTemplate Is Nothing Then
                listItem.SubItems.Add(shownVersion.RunTemplate.TypeName)
            Else
                listItem.SubItems.Add("")
            End If
            If Not shownVersion.EvaluationTemplate Is Nothing Then
                listItem.SubItems.Add(shownVersion.EvaluationTemplate.TypeName)
            Else
                listItem.SubItems.Add("")
            End If
            listItem.SubItems.Add(shownVersion.PublishedBy)
            listItem.SubItems.Add(shownVersion.Version.ToString())
            listItem.SubItems.Add(shownVersion.EffectiveDate.ToShortDateString())
            listItem.SubItems.Add(shownVersion.PublishedDate.ToShortDateString())
        End If
    End Sub


    Private Sub _startButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _startButton.Click
        Try
            ' A selected folder is entered instead of started, so start doubles as navigation in
            ' the Run style.
            If _publishedProceduresListView.SelectedItems.Count = 0 Then Return

            If _publishedProceduresListView.SelectedItems(0).Tag Is Nothing Then
                OpenFolder(_publishedProceduresListView.SelectedItems(0).Text)
            Else
                If _publishedProceduresListView.SelectedItems.Count > 0 Then

                    Dim runProcedure As RunProcedureItem = CType(_publishedProceduresListView.SelectedItems(0).Tag, RunProcedureItem)

                    ' The version captured when the list was loaded must exist and have Active
                    ' status; otherwise the user is told why, and the list is reloaded to show the
                    ' current state.
                    If runProcedure.SelectedVersion Is Nothing OrElse runProcedure.SelectedVersion.Status <> PublishedProcedureVersionStatus.Active Then
                        MessageDialogBox.ShowDialog(Me, "The procedure '" & runProcedure.PublishedProcedure.Name & "' is not possible to start because it has no active version", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        UpdatePublishedProceduresListView()
                        Return
                    Else

                        ' Make another, more rigorous test, since the previous test may lead to false positives.
                        If Not runProcedure.VerifyThatSelectedVersionIsActive Then
                            ' When the stricter check fails, the list is also reloaded so that the
                            ' version shown is up to date.
                            MessageDialogBox.ShowDialog(Me, "You have choosen to start version " & runProcedure.SelectedVersion.Version.ToString & " of the published procedure '" & runProcedure.PublishedProcedure.Name & "'. That version is no longer active and therefore the procedure cannot be started.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            UpdatePublishedProceduresListView()
                            Return
                        End If
                    End If

                    ' Storing the item and setting DialogResult closes the modal form, and DoModal
                    ' then copies _runProcedure to the caller.
                    _runProcedure = runProcedure
                    DialogResult = DialogResult.OK

                End If
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _publishedProceduresListView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles _publishedProceduresListView.BeforeLabelEdit
        Try
            'Only folders can be renamed
            If _publishedProceduresListView.Items(e.Item).Tag IsNot Nothing Then
                ' Procedure items carry a Tag, so cancelling here leaves only folders editable.
                e.CancelEdit = True
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _publishedProceduresListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles _publishedProceduresListView.KeyDown
        Try
            ' Backspace moves up one folder, the same as the up-one-level button.
            If e.KeyCode = Keys.Back Then
                OpenFolder("..")
            ElseIf e.KeyCode = Keys.F2 Then
                ' F2 starts a rename only in the Administrate style; BeforeLabelEdit still rejects
                ' procedure items.
                If _publishedProceduresListView.SelectedItems.Count > 0 AndAlso _publishedProceduresListView.LabelEdit Then
                    _publishedProceduresListView.SelectedItems(0).BeginEdit()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _detailsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _detailsButton.Click
        Try
            If _publishedProceduresListView.SelectedItems.Count = 0 OrElse _
                  _publishedProceduresListView.SelectedItems(0).Tag Is Nothing Then Return

            ' Details always shows the procedure's active version, not the version stored in the
            ' RunProcedureItem.
            Dim p As PublishedProcedureItem = CType(_publishedProceduresListView.SelectedItems(0).Tag, RunProcedureItem).PublishedProcedure

            If p Is Nothing Then Return

            If p.ActiveVersion Is Nothing Then
                MessageManager.Instance.ShowDialog(Me, "No active version found", _
                                      "Solrato", _
                                     MessageBoxButtons.OK, _
                                     MessageBoxIcon.Exclamation, _
                                     MessageBoxDefaultButton.Button1, _
                                     "")
                Return
            End If

            ' The restricted-user flag from DoModal is passed on so the details dialog can apply
            ' the same restriction.
            ViewPublishedProcedureVersionDialogBox.DoModal(Me, p.ActiveVersion, p.Name, GetCurrentDirectory, _templatesDirectory, _isRestrictedUser)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _publishedProceduresListView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles _publishedProceduresListView.AfterLabelEdit
        Try
            ' When we edit a file name we need reflect the change in the published procedure name
            Dim currentPath As String = GetCurrentDirectory()
            ' The item text still holds the old name, because the list view only applies e.Label
            ' after this handler returns uncancelled.
            Dim oldFolderName As String = _publishedProceduresListView.Items(e.Item).Text

            ' e.Label is Nothing when the edit ended without a change. A blank name, or one that
            ' differs from the old name only in case or outer spaces, is also treated as no
            ' rename.
            If e.Label Is Nothing OrElse e.Label.Trim.Length = 0 OrElse String.Compare(e.Label.Trim(), oldFolderName.Trim(), True) = 0 Then
                e.CancelEdit = True
                _publishedProceduresListView.Items(e.Item).Text = oldFolderName
            Else
                Dim invalidChars As String = "\/:*?""<>|"

                ' These are the characters the shell does not allow in folder names. Calling
                ' BeginEdit again returns the user to the label to correct it.
                If e.Label.IndexOfAny(invalidChars.ToCharArray()) <> -1 Then
                    MessageDialogBox.ShowDialog(Me, String.Format("The name '{0}' " & _
                                   "is not a valid name because it contains " & _
                                   "characters that cannot be used in a folder name. " & _
                                   "Type another name that does not include the " & _
                                   "characters {1}.", e.Label, invalidChars), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.CancelEdit = True
                    _publishedProceduresListView.Items(e.Item).BeginEdit()
                Else
                    ' Renames the folder on disk inside the current directory. The list item keeps
                    ' the new label because the edit is not cancelled.
                    Directory.Move(Path.Combine(currentPath, oldFolderName), Path.Combine(currentPath, e.Label))
                End If
            End If
        Catch ex As PathTooLongException
            ' PathTooLongException derives from IOException, so this catch must come before the
            ' IOException catch or a long name would be reported as a duplicate.
            MessageDialogBox.ShowDialog(Me, "The folder name you specified is too long. " & _
                        "Specify a different folder name.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.CancelEdit = True
            _publishedProceduresListView.Items(e.Item).BeginEdit()
        Catch ex As UnauthorizedAccessException
            MessageDialogBox.ShowDialog(Me, String.Format("The folder '{0}' could not be created. " & _
               "You may not have the privileges to create a new " & _
               "folder in this location.", e.Label), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.CancelEdit = True
        Catch ex As Security.SecurityException
            MessageDialogBox.ShowDialog(Me, String.Format("The folder '{0}' could not be created. " & _
               "You may not have the privileges to create a new " & _
               "folder in this location.", e.Label), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.CancelEdit = True
        Catch ex As IOException
            MessageDialogBox.ShowDialog(Me, String.Format("A file or folder named " & _
                       "'{0}' already exists. " & _
                       "Type another name for the folder.", e.Label), _
                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.CancelEdit = True
            _publishedProceduresListView.Items(e.Item).BeginEdit()
        Catch ex As Exception
            MessageDialogBox.ShowDialog(Me, String.Format("Cannot create '{0}'. " & _
                "Make sure that the disk is not full or write proctected.", e.Label), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.CancelEdit = True
        End Try
    End Sub

    Private Sub _pathComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _pathComboBox.SelectedIndexChanged
        Try
            ' Skipped while UpdatePublishedProceduresListView is filling the combo box; only a
            ' selection made by the user changes the folder.
            If Not _updating Then
                _currentFolderOffset.Clear()

                Dim index As Integer = _pathComboBox.SelectedIndex
                ' Item 0 is the root, so items 1 through the selected index are pushed from the
                ' shallowest to the deepest. Selecting index 2 in [root, A, B] pushes "A" and then
                ' "B", and index 0 leaves the stack empty.
                For i As Integer = 1 To index
                    _currentFolderOffset.Push(_pathComboBox.Items(i).ToString())
                Next

                UpdatePublishedProceduresListView()
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _publishedProceduresListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _publishedProceduresListView.DoubleClick
        Try
            ' The style is read from the open button's visibility: in the Administrate style a
            ' double-click opens the item, and in the Run style it starts the item if start is
            ' enabled.
            If _openPublishedProcedureButton.Visible Then
                _openPublishedProcedureButton_Click(sender, e)
            Else
                If _startButton.Enabled Then
                    _startButton_Click(sender, e)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _openPublishedProcedureButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _openPublishedProcedureButton.Click
        Dim publishedProcedureItem As PublishedProcedureItem = Nothing
        Try
            If _publishedProceduresListView.SelectedItems.Count = 0 Then Return
            If _publishedProceduresListView.SelectedItems(0).Tag Is Nothing Then
                OpenFolder(_publishedProceduresListView.SelectedItems(0).Text)
            Else
                If _publishedProceduresListView.SelectedItems.Count > 0 Then
                    Dim fileName As String = Nothing
                    Try
                        publishedProcedureItem = CType(_publishedProceduresListView.SelectedItems(0).Tag, RunProcedureItem).PublishedProcedure
                        fileName = publishedProcedureItem.FileName

                        ' Exclusive write access is taken before editing, and the file is reloaded
                        ' in case it changed on disk after the list was filled.
                        publishedProcedureItem.GetExclusiveWriteAccess(publishedProcedureItem.FileName)

                        ' Reload the file if it has changed since it was last opened
                        publishedProcedureItem.ReloadFile(True)

                        ' The versions dialog works on the locked item, and after it closes the
                        ' list is reloaded to show any changes.
                        PublishedProcedureVersionsDialogBox.DoModal(Me, publishedProcedureItem, GetCurrentDirectory, _templatesDirectory)

                    Catch ex As PublishedProcedureManagementException
                        ' A hash mismatch is reported as a corrupt file; other management errors
                        ' go to the general exception dialog.
                        Select Case ex.Type
                            Case PublishedProcedureManagementExceptionType.HashKeyDoNoMatch
                                MessageBox.Show("The file """ & fileName & """ is corrupt and cannot be opened as a published procedure file", "Solrato", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Case Else
                                ExceptionManager.Instance.ShowDialog(Me, ex)
                        End Select

                    Catch ex As Exception
                        ' Any other failure, such as not getting the lock, is reported as the
                        ' procedure being in use. The Finally block still runs before the Return.
                        MessageDialogBox.ShowDialog(Me, "The published procedure '" & publishedProcedureItem.Name & "' cannot be opened for editing because it is in use by another instance of the software.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    Finally
                        ' Write access is released on every path, including after the early Return
                        ' above.
                        publishedProcedureItem.ReleaseWriteAccess()
                    End Try

                    'Reload list
                    UpdatePublishedProceduresListView()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _pathComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _pathComboBox.DrawItem
        Try
            ' Draw the background of the ListBox control for each item.
            Dim offset As Integer = e.Index * 8
            ' Each item is indented eight pixels per index, so the path entries form a stair:
            ' index 2 starts 16 pixels to the right.
            e.DrawBackground()

            ' An index below zero means there is no item to draw, so only the background and focus
            ' rectangle are painted.
            If _pathComboBox.Items.Count = 0 OrElse e.Index < 0 Then
                e.DrawFocusRectangle()
                Return
            End If

            Dim bm As Image = Me._imageList.Images(0)
            ' The folder icon sits at the indented position, and the text is drawn two pixels to
            ' the right of it, aligned with its top.
            Dim bmRect As New Rectangle(offset + e.Bounds.X, e.Bounds.Y, _imageList.ImageSize.Width, _imageList.ImageSize.Height)

            e.Graphics.DrawImage(bm, bmRect)

            Dim myBrush As Brush
            ' Determine the color of the brush to draw each item based 
            ' on the index of the item to draw.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                myBrush = SystemBrushes.HighlightText
            Else
                myBrush = SystemBrushes.WindowText
            End If

            ' Draw the current item text based on the current Font 
            ' and the custom brush settings.
            e.Graphics.DrawString(_pathComboBox.Items(e.Index).ToString(), _
                _pathComboBox.Font, myBrush, bmRect.Right + 2, _
                bmRect.Y)

            ' If the ListBox has focus, draw a focus rectangle 
            ' around the selected item.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.DrawFocusRectangle()
            End If
        Catch ex As Exception
            ' Drawing errors are only logged, so painting never raises a message box.
            ExceptionManager.Instance.LogException(ex)
        End Try
    End Sub


    Private Sub _newFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _newFolderButton.Click
        Try
            NewFolder()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _newPublishedProcedureButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _newPublishedProcedureButton.Click
        Try
            Dim publishedProcedureItem As New PublishedProcedureItem()

            If NewPublishedProcedureDialogBox.DoModal(Me, GetCurrentDirectory, _templatesDirectory, publishedProcedureItem) = DialogResult.OK Then
                ' The new procedure's write access is released before the list reopens every .bpp
                ' file in the folder.
                publishedProcedureItem.ReleaseWriteAccess()

                UpdatePublishedProceduresListView()
            Else
                publishedProcedureItem = Nothing
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _upOneLevelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _upOneLevelButton.Click
        Try
            OpenFolder("..")
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            ' The help topic follows the style stored by DoModal, not the buttons that happen to
            ' be visible.
            If _dialogStyle = PublishedProcedureDialogStyle.Administrate Then
                PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.Administrate)
            Else
                PublishedProceduresManager.MyShowHelpTopic(Me, PublishedProceduresManager.HelpTopics.Run)
            End If
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _publishedProceduresListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _publishedProceduresListView.SelectedIndexChanged
        Try
            ' Button states depend on the current selection, so they are recalculated each time
            ' the selection changes.
            UpdateUserInterface()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

End Class
