#Region " System Namespace Imports "

Imports System.Drawing
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Text

#End Region

#Region " S200 Namespace Imports "

#End Region

#Region " Solrato Namespace Imports "

Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

#End Region

Imports System.Xml.Linq

Partial Friend Class selectTemplateDialogBoxControl
    Inherits System.Windows.Forms.UserControl

#Region " Shell Interop "

    'structure holding information about a file or perhaps a folder
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SHFILEINFO
        Dim hIcon As IntPtr 'handle to the icon of the file
        Dim iIcon As Integer 'index of the icon in the images list
        Dim dwAttributes As Integer 'file attributes
        ''' <summary>
        ''' SizeConst fixes the inline character buffers at 260 and 80. Field order must match the
        ''' native layout because the layout is sequential.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)> Dim szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=80)> Dim szTypeName As String
    End Structure

    Public Const SHGFI_ICON As Integer = 256      'get icon 
    Public Const SHGFI_SMALLICON As Integer = 1
    Public Const SHGFI_LARGEICON As Integer = 0
    Public Const SHGFI_OPENICON As Integer = 2    'get open icon 

    Public Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' The Edit styles start wizards in WizardMode.Edit and the Run styles in WizardMode.Run. The
    ''' Method styles open through _currentWizard, and the Wizard styles through the file's SubType.
    ''' </summary>
    Friend Enum SelectTemplateDialogStyle
        RunWizard
        EditWizard
        RunMethod
        EditMethod
    End Enum

#End Region

#Region " Private Class Members "

    Private _useWizards As WizardCollection
    Private mCurrentWizard As WizardDefinition
    Private _dialogStyle As SelectTemplateDialogStyle = SelectTemplateDialogStyle.EditMethod
    ''' <summary>
    ''' An empty string means no file was chosen, and a new template is started.
    ''' </summary>
    Private _returnedFileName As String = ""      ' Name of the file choosen by the user on exit, usefull only if != ""
    ''' <summary>
    ''' This holds folder names below the template folder, with the deepest one on top. An empty
    ''' stack means the template folder itself.
    ''' </summary>
    Private _currentFolderOffset As Stack         ' The path of the folder currently displayed in the listview          
    Private _updating As Boolean                  ' True when file listview is being updated; used to avoid firing events.
    Private _inSolratoMethodsDirectory As Boolean
    Private _parsedMethodName As String = ""
    Private _firstTime As Boolean = True
    ''' <summary>
    ''' The keys are stored upper-cased, e.g. "METHOD" maps to the method builder's name.
    ''' </summary>
    Private _fileExtensionAndWizardNameMap As Hashtable   ' Key is file extension (w/o period); Value is wizard name
    Private _listViewColumnSorter As ListViewColumnSorter
    Private _wizardMode As WizardMode
    Private _installDirectory As String = Path.GetDirectoryName(Application.ExecutablePath)
#End Region

#Region " Public Methods "

    Public ReadOnly Property getNameOfSelectedMethod() As String
        Get
            Return _parsedMethodName
        End Get
    End Property

#End Region

#Region "Handle button clicks"

    Public Property RootPath As String = "C:\BIA Users"

    Public Property _currentWizard As WizardDefinition
        Get
            Return mCurrentWizard
        End Get
        Set(ByVal value As WizardDefinition)
            mCurrentWizard = value
        End Set
    End Property

    ''' <summary>
    ''' These are the element and attribute names expected in MethodStructure.settings.
    ''' </summary>
    Private Const DIRECTORY_KEY As String = "Directory"
    Private Const FILE_KEY As String = "File"
    Private Const INDEX_ATTRIBUTE As String = "index"
    Private Const DISPLAY_NAME_ATTRIBUTE As String = "displayName"
    Private Const FILE_NAME_ATTRIBUTE As String = "fileName"
    ''' <summary>
    ''' Instance initializers run in declaration order. This line needs _installDirectory, and the
    ''' next line needs this one, so keep the order.
    ''' </summary>
    Private _SOLRATO_METHODS_DIRECTORY_PATH As String = Path.Combine(_installDirectory, "Solrato Methods")
    Private _METHOD_DEFINITION_FILE_PATH As String = Path.Combine(_SOLRATO_METHODS_DIRECTORY_PATH, "MethodStructure.settings")

    Private Sub selectTemplateDialogBoxControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rootNode As New TreeNode() With {.Text = RootPath, .Tag = RootPath}
        ' The placeholder child lets the node show as expandable before its real children are
        ' listed.
        rootNode.Nodes.Add("*DUMMY*")
        rootNode.ImageKey = CacheShellIcon(RootPath)
        rootNode.SelectedImageKey = rootNode.ImageKey
    End Sub

    'Load the information from the xml file in our Method Description directory

    Private Sub _browseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _browseButton.Click
        ' Displays an OpenFileDialog so the user can select a template.   
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
        openFileDialog1.Title = "Open File Dialog"
        openFileDialog1.InitialDirectory = My.Resources.DefaultTemplateFolderName
        openFileDialog1.Filter = "Templates(*.Method;*.bwImmob)|*.Method;*.bwImmob"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True
        ' This set before the dialog makes the method styles open the chosen file as a new,
        ' unnamed method.
        _inSolratoMethodsDirectory = True
        ' Show the Dialog.  
        ' If the user clicked OK in the dialog, open the selected template.   
        If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            _returnedFileName = openFileDialog1.FileName
            Dim currentWizardString As String
            ' A path containing ".bwImmob" anywhere, case-sensitive, opens the immobilization
            ' wizard. Every other file opens the method run wizard.
            If _returnedFileName.Contains(".bwImmob") Then
                currentWizardString = "immobilizationWizard"
                _currentWizard = _useWizards.GetWizard(currentWizardString)
            Else
                currentWizardString = "methodRunWizard"
                _currentWizard = _useWizards.GetWizard(currentWizardString)
            End If
            collectInformationAndOpenMethodBuilder()
        End If
    End Sub
    Public Function GetShellIconAsImage(ByVal argPath As String) As Image
        Dim shinfo As New SHFILEINFO
        ' Use this to dynamically pass the file name under examination 
        shinfo.szDisplayName = New String(Chr(0), 260)
        shinfo.szTypeName = New String(Chr(0), 80)

        'Create a copy of the icon and send back for the treeView

        Try
            ' 256 Or 1 = 257 asks for the small icon, which comes back in shinfo.hIcon.
            Dim hImg As IntPtr = SHGetFileInfo(argPath, 0, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON Or SHGFI_SMALLICON)
            ' A zero handle makes Icon.FromHandle throw, and a system without shell32 fails the
            ' call, so a blank 16x16 bitmap is returned and callers always get an image.
            Using shellIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(shinfo.hIcon)
                Return shellIcon.ToBitmap
            End Using
        Catch ex As Exception
            Dim bitmap16X16 As New Bitmap(16, 16)
            Return bitmap16X16
        Finally
            If shinfo.hIcon <> IntPtr.Zero Then
                DestroyIcon(shinfo.hIcon)
            End If
        End Try

    End Function

    Public Function CacheShellIcon(ByVal argPath As String) As String
        Dim key As String = Nothing

        ' All folders share the key "folder", and files are keyed by their extension with the
        ' period, e.g. ".method", so each icon is fetched from the shell once.
        If Directory.Exists(argPath) Then
            key = "folder"
        ElseIf File.Exists(argPath) Then
            key = Path.GetExtension(argPath)
        End If

        If Not _imageList.Images.ContainsKey(key) Then
            _imageList.Images.Add(key, GetShellIconAsImage(argPath))
        End If

        Return key
    End Function

    Private Sub ReadXML(ByVal filePath As String)
        If Not File.Exists(filePath) Then
            Throw New FileNotFoundException("Cannot find the file", filePath)
        End If
        'create our XML Element variable so that we can start working with it
        Dim rootNode As XElement = XElement.Parse(File.ReadAllText(filePath))
        ' The index attribute is ordered as a string, so "10" sorts before "2". An element without
        ' index, displayName or fileName throws here.
        For Each node As XElement In rootNode.Elements.OrderBy(Function(x) x.Attribute(INDEX_ATTRIBUTE).Value)
            'grab some of the attributes from the method description file.
            Dim myIndex = node.Attribute(INDEX_ATTRIBUTE).Value
            Dim myName = node.Attribute(DISPLAY_NAME_ATTRIBUTE).Value
            Dim currentNode As TreeNode

            ' Element names are matched case-sensitively to "Directory" and "File". At top level
            ' any other element is skipped, but inside a directory one throws at the Case Else
            ' below.
            Select Case node.Name
                Case DIRECTORY_KEY
                    currentNode = _solratoTemplatesTreeView.Nodes.Add(myName)
                    ' Top-level folders end with image 0 in both states, because the second
                    ' assignment overrides the first. Nested folders use 1 when selected.
                    currentNode.ImageIndex = 0
                    currentNode.SelectedImageIndex = 1
                    currentNode.SelectedImageIndex = 0
                    ParseDirectoryNodeAndAddToTreeView(node, currentNode)

                Case FILE_KEY
                    Dim myFilePath = Path.Combine(_SOLRATO_METHODS_DIRECTORY_PATH, node.Attribute(FILE_NAME_ATTRIBUTE).Value)
                    ' Entries whose file is missing are left out of the tree without notice.
                    If File.Exists(myFilePath) Then
                        currentNode = _solratoTemplatesTreeView.Nodes.Add(myName)
                        currentNode.ImageIndex = 2
                        currentNode.SelectedImageIndex = 2
                        currentNode.Tag = myFilePath
                    End If
            End Select
        Next
    End Sub

    'ensure our node has children nodes
    Private Sub ParseDirectoryNodeAndAddToTreeView(ByVal rootNode As XElement, ByVal rootTreeNode As TreeNode)
        If rootNode Is Nothing OrElse rootNode.Nodes Is Nothing Then
            Return
        End If
        'iterate through each child and insert into treeview
        Dim currentNode As TreeNode

        For Each node As XElement In rootNode.Elements.OrderBy(Function(x) x.Attribute(INDEX_ATTRIBUTE).Value)
            'grab some of the attributes from the method description file.
            Dim myIndex = node.Attribute(INDEX_ATTRIBUTE).Value
            Dim myName = node.Attribute(DISPLAY_NAME_ATTRIBUTE).Value

            Select Case node.Name
                Case DIRECTORY_KEY
                    currentNode = rootTreeNode.Nodes.Add(myName)
                    currentNode.ImageIndex = 0
                    currentNode.SelectedImageIndex = 1
                    ParseDirectoryNodeAndAddToTreeView(node, currentNode)

                Case FILE_KEY
                    ' A failure while resolving one file entry drops only that entry and leaves
                    ' the rest of the tree intact.
                    Try
                        Dim myFilePath = Path.Combine(_SOLRATO_METHODS_DIRECTORY_PATH, node.Attribute(FILE_NAME_ATTRIBUTE).Value)
                        If File.Exists(myFilePath) Then
                            currentNode = rootTreeNode.Nodes.Add(myName)
                            currentNode.ImageIndex = 2
                            currentNode.SelectedImageIndex = 2
                            ' myFilePath is already rooted, so Path.Combine returns it unchanged
                            ' and nested file tags hold the same full path as top-level ones.
                            currentNode.Tag = Path.Combine(_installDirectory, myFilePath)
                        End If
                    Catch ex As Exception
                    End Try

                Case Else
                    ' An unknown nested element aborts ReadXML. browseForTemplate reports the
                    ' exception.
                    Throw New ArgumentOutOfRangeException()

            End Select


        Next
    End Sub

    Sub showAndPopulateFileMenu(ByVal dialogStyle As SelectTemplateDialogStyle)
        ' IIf yields an Object that is converted to WizardMode: Edit for the edit styles and Run
        ' for the run styles.
        _wizardMode = IIf(dialogStyle = SelectTemplateDialogStyle.EditMethod Or dialogStyle = SelectTemplateDialogStyle.EditWizard, WizardMode.Edit, WizardMode.Run)
        _dialogStyle = dialogStyle
        InitializeDialog(dialogStyle)
    End Sub
    Sub focusAndRefreshSolratoTemplates()
        _solratoTemplatesTreeView.Focus()

    End Sub


    Private Function InitializeDialog(ByVal dialogStyle As SelectTemplateDialogStyle) As Boolean
        Dim rootNode As TreeNode, currentNode As TreeNode
        Dim selectedNode As TreeNode = Nothing
        Dim currentWizardGroup As WizardCollection.WizardGroup
        Dim foundWizard As WizardDefinition
        'currentWizardString is an empty string if there is no current method being inspected.
        Dim currentWizardString As String = ""
        Dim collapsedGroups() As String
        Dim bSuccess As Boolean = True

        ' Initialize class members
        If _currentFolderOffset Is Nothing Then _currentFolderOffset = New Stack

        ' The full setup runs only while the map is Nothing. ForceEmptyAndReset clears it to force
        ' a rebuild; otherwise a call only refreshes the Up button.
        If _fileExtensionAndWizardNameMap Is Nothing Then
            _useWizards = ApplicationManager.Wizards

            'Default to run method wizard
            _currentWizard = _useWizards.GetWizard("methodRunWizard")
            ' Each template extension must be unique across the method builder and all wizards,
            ' because Hashtable.Add throws on a duplicate key. The keys are stored upper-cased and
            ' also compared without case.
            _fileExtensionAndWizardNameMap = New Hashtable(StringComparer.InvariantCultureIgnoreCase)

            If ApplicationManager.MethodBuilder IsNot Nothing Then
                _fileExtensionAndWizardNameMap.Add(CType(ApplicationManager.MethodBuilder, XmlBagCollection).TemplateExtension, ApplicationManager.MethodBuilder.Name)
            End If

            For Each wizard As WizardDefinition In ApplicationManager.Wizards
                _fileExtensionAndWizardNameMap.Add(wizard.TemplateExtension, wizard.Name)
            Next

            Dim di As DirectoryInfo = New DirectoryInfo(S200Settings.TemplateDirectory)
            ' bSuccess becomes False only when neither the configured folder nor the default
            ' folder exists.
            If Not di.Exists Then
                ' If we can't find the templates directory,
                ' see if we can find the default template folder
                If Directory.Exists(My.Resources.DefaultTemplateFolderName) Then
                    MyMessageBox.Show(MessageResourceId.TemplatesFolderNotFoundOpeningDefaultTemplateFolder, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MyMessageBox.Show(MessageResourceId.TemplatesFolderNotFound, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    bSuccess = False
                End If
            End If

            Select Case dialogStyle
                Case SelectTemplateDialogStyle.EditMethod
                    Me.Text = "Open/New Method"
                Case SelectTemplateDialogStyle.EditWizard
                    Me.Text = "Open/New Wizard Template"
                Case SelectTemplateDialogStyle.RunMethod
                    Me.Text = "Run Method"
                Case SelectTemplateDialogStyle.RunWizard
                    Me.Text = "Run Wizard Template"
            End Select


            ' Set up listview and Solrato Templates TreeView appropriately
            If _dialogStyle = SelectTemplateDialogStyle.EditMethod Then
                ' The columns are added only once, so repeated setups do not duplicate them.
                If _myTemplatesListView.Columns.Count = 0 Then
                    _myTemplatesListView.Columns.Add("Name", 250, HorizontalAlignment.Left)
                    _myTemplatesListView.Columns.Add("Type", 150, HorizontalAlignment.Left)
                    _myTemplatesListView.Columns.Add("Modified", 100, HorizontalAlignment.Left)
                End If
                ' A new sorter is created on each rebuild, so the sort column and direction reset.
                _listViewColumnSorter = New ListViewColumnSorter()
                _myTemplatesListView.ListViewItemSorter = _listViewColumnSorter

                _useWizards = ApplicationManager.Wizards

                collapsedGroups = S200Settings.CollapsedToolOrWizardGroups(ApplicationManager.Wizards.Name).ToUpper.Split(";".ToCharArray)
                currentWizardString = S200Settings.SelectedToolOrWizardId(ApplicationManager.Wizards.Name)
                ' In the edit-method style the method builder is the current type. Its extension
                ' drives the list icons and the file filter.
                _currentWizard = ApplicationManager.MethodBuilder
                If bSuccess Then
                    ' The list is filled only if some template folder exists.
                    UpdateMyTemplateListView()
                End If

            Else
                _solratoTemplatesTreeView.BeginUpdate()
                _solratoTemplatesTreeView.Nodes.Clear()
                collapsedGroups = S200Settings.CollapsedToolOrWizardGroups(ApplicationManager.Wizards.Name).ToUpper.Split(";".ToCharArray)

                For Each currentWizardGroup In ApplicationManager.Wizards.GetGroupsAtServiceModeLevel(StateManager.Instance.ServiceModeLevel)
                    rootNode = New TreeNode(currentWizardGroup.Name, 0, 1)
                    rootNode.Name = currentWizardGroup.Name
                    For Each foundWizard In currentWizardGroup.GetWizardsAtServiceModeLevel(StateManager.Instance.ServiceModeLevel)
                        currentNode = New TreeNode(foundWizard.Name, foundWizard.PictureId, foundWizard.PictureId)
                        currentNode.Tag = foundWizard.Id
                        rootNode.Nodes.Add(currentNode)
                        ' Wizard Ids are compared without case.
                        If String.Compare(currentWizardString, foundWizard.Id, True) = 0 Then
                            selectedNode = currentNode
                        End If
                    Next
                    ' Collapsed group names are stored as one semicolon-separated string and
                    ' compared upper-cased, e.g. "Group A;Tools" gives {"GROUP A", "TOOLS"}.
                    If (Array.IndexOf(collapsedGroups, currentWizardGroup.Name.ToUpper) >= 0) Then
                        rootNode.Collapse()
                    Else
                        rootNode.Expand()
                    End If
                    If Not _solratoTemplatesTreeView.Nodes.ContainsKey(rootNode.Name) Then
                        _solratoTemplatesTreeView.Nodes.Add(rootNode)
                    End If
                Next
                If Not selectedNode Is Nothing Then
                    _solratoTemplatesTreeView.SelectedNode = selectedNode
                End If
                _solratoTemplatesTreeView.EndUpdate()
            End If
            browseForTemplate()
        End If

        UpdateUserInterface()
        _firstTime = False
        Return bSuccess
    End Function

    Private Sub UpdateMyTemplateListView()
        _myTemplatesListView.Items.Clear()
        _pathComboBox.Items.Clear()
        _upOneLevelButton.Enabled = _currentWizard IsNot Nothing

        If _currentWizard Is Nothing OrElse _inSolratoMethodsDirectory Then
            _myTemplatesListView.ContextMenuStrip = Nothing ' Disable context menu when no wizard is selected
        End If

        Try
            Dim folder As String, fileList() As String, fileName As String

            ' This must be set before SelectedIndex is assigned below; otherwise
            ' _pathComboBox_SelectedIndexChanged would rebuild the folder stack and call back into
            ' this method.
            _updating = True

            ' Update Directory combobox - folder contents depends on whether or not
            ' we are looking at Solrato Templates or My Templates

            If _inSolratoMethodsDirectory Then
                folder = GetCurrentDirectory()
                _pathComboBox.Items.Insert(0, "Solrato Methods")
            Else
                Dim pathPart As String
                ' The stack enumerates the newest folder first, so inserting each part at index 0
                ' leaves the parts in top-down order.
                For Each pathPart In _currentFolderOffset
                    _pathComboBox.Items.Insert(0, pathPart)
                Next
                folder = GetCurrentDirectory()
            End If

            _pathComboBox.Items.Insert(0, Path.GetFileName(GetTemplateFolder))
            ' The last item is the deepest folder shown. Setting it fires SelectedIndexChanged,
            ' which _updating makes ignore.
            _pathComboBox.SelectedIndex = _pathComboBox.Items.Count - 1  ' Zero-based index

            ' fill top parts of listview (folders)

            _myTemplatesListView.BeginUpdate()
            Dim folderItem As String

            For Each folderItem In Directory.GetDirectories(folder)
                ' Add item for item
                _myTemplatesListView.Items.Add(Path.GetFileName(folderItem), 0)
            Next folderItem

            ' fill bottom part of listview (files)

            Dim de As DictionaryEntry
            ' There is one directory search per mapped extension. When no wizard is current, only
            ' folders are listed.
            For Each de In _fileExtensionAndWizardNameMap
                If (_currentWizard IsNot Nothing) Then
                    fileList = Directory.GetFiles(folder, "*." & de.Key.ToString)
                    For Each fileName In fileList
                        AddFileToTemplateListView(fileName)
                    Next fileName
                End If
            Next de
            'Catch when unable to access a file because it was removed from the back-end but still in the front-end
        Catch ex As Exception
            ' An error is shown only at the template root. Below it, the method moves up one level
            ' and retries through OpenFolder. The retries stop at the root because
            ' OpenFolder("..") returns there without refreshing.
            If (_currentFolderOffset.Count = 0) Then
                ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
            End If
            OpenFolder("..")
        Finally
            _myTemplatesListView.EndUpdate()
            _updating = False
        End Try
    End Sub

    Private Sub UpdateSolratoTemplatesListView()
        _pathComboBox.Items.Clear()

        If _currentWizard Is Nothing OrElse _inSolratoMethodsDirectory Then
            _solratoTemplatesTreeView.ContextMenuStrip = Nothing ' Disable context menu
        End If
        If _currentWizard IsNot Nothing Then

            Try
                Dim folder As String

                _updating = True

                ' Update Directory combobox - folder contents depends on whether or not
                ' we are looking at Solrato Templates or My Templates
                If _inSolratoMethodsDirectory Then
                    folder = GetCurrentDirectory()
                    _pathComboBox.Items.Insert(0, "Solrato Methods")
                Else
                    Dim pathPart As String
                    For Each pathPart In _currentFolderOffset
                        _pathComboBox.Items.Insert(0, pathPart)
                    Next
                    folder = GetCurrentDirectory()
                End If

                _pathComboBox.Items.Insert(0, Path.GetFileName(GetTemplateFolder))
                _pathComboBox.SelectedIndex = _pathComboBox.Items.Count - 1  ' Zero-based index

                Dim inMyTemplatesCurrentFolder = _currentFolderOffset.Count = 0 And _
                                                 (_dialogStyle = SelectTemplateDialogStyle.EditMethod Or _
                                                  _dialogStyle = SelectTemplateDialogStyle.RunMethod) And _
                                                 Not _inSolratoMethodsDirectory

                ' fill top parts of solrato templates (folders)

                _solratoTemplatesTreeView.BeginUpdate()

                Dim info As String
                For Each info In Directory.GetDirectories(folder)

                Next info

                ' fill bottom part of listview (files)

                For Each fileName In Directory.GetFiles(folder, "*." & _currentWizard.TemplateExtension)
                    ' Files found here go into the My Templates list, not into the tree.
                    AddFileToTemplateListView(fileName)
                Next
                'Catch when unable to access a file because it was removed from the back-end but still in the front-end
            Catch ex As Exception
                If (_currentFolderOffset.Count = 0) Then
                    ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
                End If
                OpenFolder("..")
            Finally
                _solratoTemplatesTreeView.EndUpdate()
                _updating = False
                UpdateUserInterface()
            End Try
        End If
    End Sub

    Private Sub UpdateUserInterface()
        ' Up is enabled only below the root of My Templates. This overrides the value set at the
        ' start of UpdateMyTemplateListView.
        _upOneLevelButton.Enabled = (_currentFolderOffset.Count > 0) And Not _inSolratoMethodsDirectory
    End Sub

    Private Sub AddFileToTemplateListView(ByVal fileName As String)
        Dim listItem As ListViewItem = Nothing
        Dim fileExtension As String
        ' Image 2 is the generic template icon. Image 4 marks files with the method builder's
        ' extension in the method styles.
        Dim imageIndex As Integer = 2 ' Default to image for generic template image
        Try
            fileExtension = Path.GetExtension(fileName)
            ' Remove the period from the extension - Path.GetExtension returns the period so lets get rid of it
            If fileExtension.StartsWith(".") Then
                fileExtension = fileExtension.Substring(1)
            End If

            ' Special case for .method -- doesn't use standard template infrastructure

            If _dialogStyle = SelectTemplateDialogStyle.EditMethod Or _
               _dialogStyle = SelectTemplateDialogStyle.RunMethod Then
                If String.Compare(fileExtension, _currentWizard.TemplateExtension, True) = 0 Then
                    imageIndex = 4
                End If
            End If

            ' get name of file without extension
            listItem = _myTemplatesListView.Items.Add(Path.GetFileNameWithoutExtension(fileName), imageIndex)
            ' The extension must be a key of _fileExtensionAndWizardNameMap. If this lookup
            ' throws, the item is already in the list, and the catch keeps it without Type, date
            ' or Tag.
            listItem.SubItems.Add(_fileExtensionAndWizardNameMap(fileExtension.ToUpper).ToString)
            listItem.SubItems.Add(File.GetLastWriteTime(fileName).ToShortDateString) ' Only show date, not time
            listItem.Tag = fileName
        Catch ex As Exception
            ' If we have problems parsing the file, just show file name with extension
            If listItem Is Nothing Then
                ' This runs only if adding the item failed. The full file name with extension is
                ' then shown with the generic image.
                listItem = _myTemplatesListView.Items.Add(Path.GetFileName(fileName), 2)
            End If
        End Try
    End Sub

    Private Function GetCurrentFileSelectFilter() As String
        Dim filter As String = ""
        Dim sb As New StringBuilder

        With sb
            If _dialogStyle = SelectTemplateDialogStyle.EditMethod OrElse _
                _dialogStyle = SelectTemplateDialogStyle.RunMethod Then
                .Append("Methods (*.")
                .Append(_currentWizard.TemplateExtension)
                .Append(")|*.")
                .Append(_currentWizard.TemplateExtension)
                filter = .ToString
            Else
                If _currentWizard Is Nothing Then

                    ' Need to include ALL templates
                    Dim wizard As WizardDefinition
                    For Each wizard In ApplicationManager.Wizards
                        ' The builder is empty before the first pattern, so a separator goes only
                        ' between patterns.
                        If .Length > 0 Then
                            .Append(";")
                        End If
                        .Append("*.")
                        .Append(wizard.TemplateExtension)
                    Next

                    ' The insert is done once, giving e.g. "All Templates|*.a;*.b|W1 (*.a)|*.a|W2
                    ' (*.b)|*.b".
                    .Insert(0, "All Templates|", 1)

                    For Each wizard In ApplicationManager.Wizards
                        .Append("|")
                        .Append(wizard.Name)
                        .Append(" (*.")
                        .Append(wizard.TemplateExtension)
                        .Append(")|")
                        .Append("*.")
                        .Append(wizard.TemplateExtension)
                    Next wizard

                    filter = sb.ToString

                Else
                    ' No space is added between the name and "Templates", e.g. "ImmobTemplates
                    ' (*.x)|*.x|All Templates|*.x;*.y".
                    .Append(_currentWizard.Name)
                    .Append("Templates (*.")
                    .Append(_currentWizard.TemplateExtension)
                    .Append(")|*.")
                    .Append(_currentWizard.TemplateExtension)
                    .Append("|All Templates|")
                    Dim nWizardCount As Integer = 0

                    Dim wizard As WizardDefinition
                    For Each wizard In ApplicationManager.Wizards
                        If nWizardCount > 0 Then
                            .Append(";")
                        End If
                        .Append("*.")
                        .Append(wizard.TemplateExtension)
                        nWizardCount += 1
                    Next

                    filter = sb.ToString

                End If
            End If
        End With

        Return filter
    End Function

#End Region

#Region "Handle BrowseDialog Treeview"

    Private Sub OpenFolder(ByVal folderName As String)
        If folderName = ".." Then
            If _currentFolderOffset.Count = 0 Then
                Return
            End If
            ' At the root, ".." returns before this line and the list is not refreshed.
            _currentFolderOffset.Pop()
        Else
            _currentFolderOffset.Push(folderName)
            UpdateUserInterface()
        End If
        UpdateMyTemplateListView()
    End Sub

    Private Sub RenameItem(ByVal itemText As String)
        Dim listItem As ListViewItem
        For Each listItem In _myTemplatesListView.Items
            If listItem.Text.ToUpper = itemText.ToUpper Then
                ' The first item whose text matches without case is edited in place. The actual
                ' rename happens in AfterLabelEdit.
                listItem.BeginEdit()
                Return
            End If
        Next listItem
    End Sub

    Private Sub DeleteItem(ByVal itemText As String)
        Dim listItem As ListViewItem
        For Each listItem In _myTemplatesListView.Items
            ' Tag holds the full path - for directories it is null
            If listItem.Text.ToUpper = itemText.ToUpper Then
                Try
                    ' A Nothing Tag marks a folder, as elsewhere in the list. A folder is deleted
                    ' only when it has no files and no subfolders.
                    If listItem.Tag Is Nothing Then
                        ' Delete method folder, but only if empty
                        If (Directory.GetFiles(System.IO.Path.Combine(GetCurrentDirectory(), listItem.Text)).GetLength(0) > 0) OrElse _
                            ((Directory.GetDirectories(System.IO.Path.Combine(GetCurrentDirectory(), listItem.Text)).GetLength(0) > 0)) Then
                            MyMessageBox.Show(MessageResourceId.CannotDeleteNonEmptyDirectory, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        Else
                            If MyMessageBox.Show(OneParameterMessageResourceId.DeleteDirectoryQuery, listItem.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                Directory.Delete(Path.Combine(GetCurrentDirectory(), listItem.Text))
                            End If
                        End If
                    Else
                        If MyMessageBox.Show(OneParameterMessageResourceId.DeleteFileQuery, listItem.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            ' This deletes the selected item's path rather than listItem's.
                            ' Callers pass the selected item's text, so the two refer to the same
                            ' entry.
                            File.Delete(_myTemplatesListView.SelectedItems(0).Tag.ToString)
                        End If
                    End If
                Catch ex As Exception
                    MyMessageBox.Show(OneParameterMessageResourceId.DeleteFailure, listItem.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' The list is refreshed after every outcome, including a declined prompt or a
                ' failed delete.
                UpdateMyTemplateListView()
                Return
            End If
        Next listItem
    End Sub

    ' After determining what is selected in the Solrato Templates
    ' scroll window, or what folder navigation has gotten to in My Templates,
    ' the following routine determines what the current folder is.
    Private Function GetCurrentDirectory() As String
        Dim directory As String

        If _inSolratoMethodsDirectory Then
            ' Application.StartupPath is the executable's folder, so this is the same folder as
            ' _SOLRATO_METHODS_DIRECTORY_PATH.
            directory = Path.Combine(Application.StartupPath, "Solrato Methods")
        Else
            ' Get current folder to display
            Dim pathPart As String
            Dim stackPath As String
            stackPath = ""
            For Each pathPart In _currentFolderOffset
                ' The stack enumerates the deepest folder first. After pushes of "A" then "B",
                ' this builds "B" and then "A\B", giving GetTemplateFolder()\A\B.
                stackPath = Path.Combine(pathPart, stackPath)
            Next pathPart
            directory = Path.Combine(GetTemplateFolder(), stackPath)
        End If

        Return directory
    End Function

    Private Function IsSolratoMethodsDirectorySelected() As Boolean
        If _solratoTemplatesTreeView.SelectedImageKey Is ("") Then
            Return False

        ElseIf _solratoTemplatesTreeView.SelectedNode Is Nothing Then
            ' Nothing selected - assume Solrato folder since we do not want to
            ' let the name change
            Return True

        ElseIf _myTemplatesListView.SelectedItems(0).ImageIndex = 3 Then ' Is Solrato templates directory
            Return True

        Else
            Return False
        End If
    End Function

    Private Function GetTemplateFolder() As String
        Dim templateFolder As String = S200Settings.TemplateDirectory

        ' The default folder is used only when the configured one is missing and the default
        ' exists. Otherwise the configured path is returned even if it does not exist.
        If (Not Directory.Exists(templateFolder)) AndAlso (Directory.Exists(My.Resources.DefaultTemplateFolderName)) Then
            ' Should only occur only once when run on a new S200 system when running in default folder
            templateFolder = My.Resources.DefaultTemplateFolderName
        End If

        Return templateFolder
    End Function
#End Region

#Region "Handle Solrato Templates TreeView events"
    Private Sub _solratoTemplatesTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _solratoTemplatesTreeView.AfterSelect
        'On selection in Solrato methods directory, care only if it is a file not a directory.
        _inSolratoMethodsDirectory = True
        Try
            ' Only care about File nodes - not the Top Level Directory's child nodes.
            Try
                ' Group nodes and nodes without a Tag clear the wizard. In the wizard tree, leaf
                ' nodes carry a wizard Id in their Tag, so they pass as files too.
                If e.Node.Nodes.Count > 0 Or e.Node.Tag Is Nothing Then
                    ' Not a file; rather, a root folder.  Thus, return an invalid file name
                    _currentWizard = Nothing
                Else
                    ' Now have name of the selected template under Solrato Templates
                    Dim wizardName = e.Node.Text
                    ' The node text is compared case-sensitively. Every other text, including
                    ' "methodRun", maps to the method run wizard.
                    If wizardName = "Immobilization" Then
                        wizardName = "immobilizationWizard"
                        _currentWizard = _useWizards.GetWizard(wizardName)
                    ElseIf wizardName = "methodRun" Then
                        wizardName = "methodRunWizard"
                        _currentWizard = _useWizards.GetWizard(wizardName)
                    Else
                        wizardName = "methodRunWizard"
                        _currentWizard = _useWizards.GetWizard(wizardName)
                    End If
                End If
                ' Open stays disabled whenever _currentWizard ends up Nothing, including when the
                ' lookup throws.
                _solratoTemplatesOpenButton.Enabled = (_currentWizard IsNot Nothing)
            Catch ex As Exception
                _currentWizard = Nothing
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _solratoTemplatesTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solratoTemplatesTreeView.DoubleClick
        ' This duplicates functionality in OK button
        Try
            _solratoTemplatesOpenButton_Click(sender, e)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _solratoTemplatesOpenButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solratoTemplatesOpenButton.Click
        Try
            _returnedFileName = ""
            _inSolratoMethodsDirectory = True
            ' The Tag holds a full file path for method tree files. Group nodes have no Tag and
            ' disable Open. With no selected node the exception is swallowed and nothing opens.
            If (_solratoTemplatesTreeView.SelectedNode.Tag IsNot Nothing) AndAlso (_solratoTemplatesTreeView.SelectedNode.Tag.ToString <> "") Then
                _returnedFileName = _solratoTemplatesTreeView.SelectedNode.Tag.ToString
                If (SaveFileDialogAPI.CheckFilePathLength(_returnedFileName) = False) Then
                    ' The 240 is passed to the message as its single parameter.
                    MyMessageBox.Show(OneParameterMessageResourceId.FilePathToLong, 240, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    _returnedFileName = ""
                    Return
                End If
            End If
            If Not String.IsNullOrEmpty(_returnedFileName) Then
                _solratoTemplatesOpenButton.Enabled = True
                collectInformationAndOpenMethodBuilder()
            Else
                _solratoTemplatesOpenButton.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Handle Update UI after activity"

    '--------------------------------------------------------------------------------------------------
    '   Bring up help files when user clicks the help button
    '--------------------------------------------------------------------------------------------------
    Private Sub _helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            Select Case _dialogStyle
                Case SelectTemplateDialogStyle.EditMethod
                    MyShowHelpTopic(Me.ParentForm, HelpTopics.EditMethod)
                Case SelectTemplateDialogStyle.EditWizard
                    MyShowHelpTopic(Me.ParentForm, HelpTopics.EditWizardTemplate)
                Case SelectTemplateDialogStyle.RunMethod
                    MyShowHelpTopic(Me.ParentForm, HelpTopics.RunMethod)
                Case SelectTemplateDialogStyle.RunWizard
                    MyShowHelpTopic(Me.ParentForm, HelpTopics.RunWizardTemplate)
            End Select
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _newButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            _returnedFileName = ""
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

    Private Function IsListItemADirectory(ByVal index As Integer) As Boolean
        Return (_myTemplatesListView.Items(index).Tag Is Nothing)
    End Function
    Private Shared Function IsListItemADirectory(ByVal item As ListViewItem) As Boolean
        Return (item.Tag Is Nothing)
    End Function
#Region "Handle My Templates Listview events"

    Private Sub _myTemplatesListView_Click(sender As Object, e As EventArgs) Handles _myTemplatesListView.Click
        If Not _myTemplatesListView.FocusedItem.Tag Is Nothing Then
            ' The match is case-sensitive and checks anywhere in the path, the same rule the
            ' Browse button uses.
            If _myTemplatesListView.FocusedItem.Tag.ToString.Contains(".bwImmob") Then
                _currentWizard = _useWizards.GetWizard("immobilizationWizard")
            Else
                _currentWizard = _useWizards.GetWizard("methodRunWizard")
            End If
        End If
    End Sub

    Private Sub _myTemplatesListView_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles _myTemplatesListView.ItemSelectionChanged
        Try
            Try
                If (Not e.Item.Selected) Or (e.Item.Tag Is Nothing) Then
                    _myTemplatesOpenButton.Enabled = False
                Else
                    ' The wizard follows the file type, by the same rule the Click handler uses,
                    ' so keyboard selection picks the immobilization wizard for .bwImmob files.
                    If e.Item.Tag.ToString.Contains(".bwImmob") Then
                        _currentWizard = _useWizards.GetWizard("immobilizationWizard")
                    Else
                        _currentWizard = _useWizards.GetWizard("methodRunWizard")
                    End If
                    _myTemplatesOpenButton.Enabled = True
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _myTemplatesListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles _myTemplatesListView.ColumnClick
        _solratoTemplatesOpenButton.Enabled = False

        ' Outside the edit-method style no sorter exists, and the exception is swallowed.
        Try
            ' Determine whether the column is the same as the last column clicked.
            If e.Column = _listViewColumnSorter.SortColumn Then
                ' Reverse the current sort direction for this column.
                If _listViewColumnSorter.Order = SortOrder.Ascending Then
                    _listViewColumnSorter.Order = SortOrder.Descending
                Else
                    _listViewColumnSorter.Order = SortOrder.Ascending
                End If
            Else
                ' Set the column number that is to be sorted; default to ascending.
                _listViewColumnSorter.SortColumn = e.Column
                _listViewColumnSorter.Order = SortOrder.Ascending
            End If

            ' Perform the sort with these new sort options.
            _myTemplatesListView.Sort()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub _myTemplatesListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _myTemplatesListView.KeyDown
        Try
            ' Backspace goes up a level. F2 and Delete are blocked for the Solrato folder and in
            ' Solrato mode. Enter opens the item.
            If e.KeyCode = Keys.Back Then
                ' Backspace key - Up one level
                OpenFolder("..")
            ElseIf e.KeyCode = Keys.F2 Then
                ' F2 key - Rename
                If IsSolratoMethodsDirectorySelected() Then
                    Return
                End If
                If _inSolratoMethodsDirectory Then Return
                If _myTemplatesListView.SelectedItems.Count > 0 Then
                    _myTemplatesListView.SelectedItems(0).BeginEdit()
                End If
            ElseIf e.KeyCode = Keys.Delete Then
                ' Delete key - Delete
                If IsSolratoMethodsDirectorySelected() Then
                    Return
                End If
                If _inSolratoMethodsDirectory Then Return
                If _myTemplatesListView.SelectedItems.Count > 0 Then
                    DeleteItem(_myTemplatesListView.SelectedItems(0).Text)
                End If
            ElseIf e.KeyCode = Keys.Enter Then
                ' Enter key - open file
                _myTemplatesOpenButton_Click(sender, e)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _myTemplatesListView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles _myTemplatesListView.AfterLabelEdit
        Try
            ' To rename a file or directory, compute the full path from currentdir, the 
            ' current name (from the listview) and the new name (from e.Label)
            Dim currentDir As String = GetCurrentDirectory()
            Dim currentFileOrDirName As String = _myTemplatesListView.Items(e.Item).Text
            ' Empty names are rejected, and so is the current name compared without case. For
            ' example, renaming "abc" to "ABC" is cancelled.
            If (e.Label Is Nothing) OrElse (e.Label.Trim.Length = 0) OrElse (String.Compare(e.Label.Trim, currentFileOrDirName.Trim, True) = 0) Then
                ' Do not allow empty names or names beginning with spaces, or setting
                ' the filename to it's current name (case insensitive comparison)
                e.CancelEdit = True
                _myTemplatesListView.Items(e.Item).Text = currentFileOrDirName
            Else
                Dim invalidChars As String = "\/:*?""<>|"
                If e.Label.IndexOfAny(invalidChars.ToCharArray) <> -1 Then
                    If Me.IsListItemADirectory(e.Item) Then
                        MyMessageBox.Show(TwoParameterMessageResourceId.InvalidCharactersInPath, e.Label, invalidChars, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MyMessageBox.Show(TwoParameterMessageResourceId.InvalidCharactersInFileName, e.Label, invalidChars, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    e.CancelEdit = True
                    _myTemplatesListView.Items(e.Item).BeginEdit()
                Else
                    If Me.IsListItemADirectory(e.Item) Then
                        ' If it's a directory
                        Directory.Move(Path.Combine(currentDir, currentFileOrDirName), Path.Combine(currentDir, e.Label))
                    Else
                        ' Else its a file
                        Dim originalFilePath As String = Path.Combine(currentDir, _myTemplatesListView.Items(e.Item).Tag.ToString)
                        ' The old extension is always appended. Typing "New" for "Old.method"
                        ' gives "New.method", and typing "x.method" gives "x.method.method".
                        Dim newFilePath As String = Path.Combine(currentDir, e.Label) & Path.GetExtension(originalFilePath)
                        ' Directory.Move also moves a single file, which is why it is used for
                        ' both cases.
                        Directory.Move(originalFilePath, newFilePath)
                        ' The Tag must follow the rename, because opening and deleting read the
                        ' path from the Tag and not from the label.
                        _myTemplatesListView.Items(e.Item).Tag = newFilePath
                    End If

                End If
            End If
        Catch ex As System.IO.PathTooLongException
            ' Prompt for a new name, keeping last name entered as default
            ' for editing
            e.CancelEdit = True
            ' The editor is reopened with the last text typed, so the user can shorten it.
            _myTemplatesListView.Items(e.Item).BeginEdit()
        Catch ex As System.UnauthorizedAccessException
            ' Expected exception when filename contains path
            If Me.IsListItemADirectory(e.Item) Then
            Else
            End If
            ' Access and security failures cancel the edit without reopening the editor.
            e.CancelEdit = True
        Catch ex As System.Security.SecurityException
            ' Expected exception when filename contains illegal characters
            If Me.IsListItemADirectory(e.Item) Then
            Else
            End If
            e.CancelEdit = True
        Catch ex As System.IO.IOException
            'Expected Exception when invalid name is entered (e.g. aux)
            If Me.IsListItemADirectory(e.Item) Then
            Else
            End If
            e.CancelEdit = True
            ' Other I/O failures, such as an existing target or a reserved name, reopen the editor
            ' for another try.
            _myTemplatesListView.Items(e.Item).BeginEdit()
        Catch ex As Exception
            MyMessageBox.Show(MessageResourceId.FailedToRenameFileOrDirectory, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.CancelEdit = True
            _myTemplatesListView.Items(e.Item).BeginEdit()
        End Try
    End Sub

    Private Sub _myTemplatesListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _myTemplatesListView.DoubleClick
        ' This duplicates functionality in OK button
        Try
            _myTemplatesOpenButton_Click(sender, e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _myTemplatesListView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _myTemplatesListView.Enter
        ' Entering the list switches to My Templates mode and refreshes the dialog through
        ' InitializeDialog.
        _inSolratoMethodsDirectory = False
        _solratoTemplatesTreeView.SelectedNode = Nothing
        InitializeDialog(SelectTemplateDialogStyle.EditMethod)

        If _currentWizard Is Nothing Then
            ' The list defaults to the method run wizard when nothing else was chosen.
            _currentWizard = _useWizards.GetWizard("methodRunWizard")
        End If

    End Sub

    Private Sub _myTemplatesOpenButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _myTemplatesOpenButton.Click
        Try
            _returnedFileName = ""
            If (_myTemplatesListView.SelectedItems.Count > 0) Then
                If _myTemplatesListView.SelectedItems(0).Tag Is Nothing Then
                    ' Image 3 marks the entry that leaves the Solrato view. Any other Tag-less
                    ' item is a folder to open.
                    If (_myTemplatesListView.SelectedItems(0).ImageIndex = 3) Then
                        _inSolratoMethodsDirectory = False
                        UpdateMyTemplateListView()
                        Return
                    Else
                        OpenFolder(_myTemplatesListView.SelectedItems(0).Text)
                    End If
                ElseIf _myTemplatesListView.FocusedItem.Text <> "" Then
                    ' The path comes from the focused item, not from the selected one.
                    _returnedFileName = _myTemplatesListView.FocusedItem.Tag.ToString
                    If (SaveFileDialogAPI.CheckFilePathLength(_returnedFileName) = False) Then
                        MyMessageBox.Show(OneParameterMessageResourceId.FilePathToLong, 240, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        _returnedFileName = ""
                        Return
                    End If
                End If
                If _returnedFileName IsNot "" Then
                    collectInformationAndOpenMethodBuilder()
                End If
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

#End Region

#Region "Handle My Templates Pathbar Events"
    Private Sub _pathComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _pathComboBox.SelectedIndexChanged
        Try
            If _updating Then Return

            ' First, update _currentFolderOffset stack
            If _inSolratoMethodsDirectory Then
                ' In Solrato mode only the first item does anything: it returns to the My
                ' Templates root.
                If _pathComboBox.SelectedIndex = 0 Then
                    _currentFolderOffset.Clear()
                    _inSolratoMethodsDirectory = False
                End If
            Else
                _currentFolderOffset.Clear()
                Dim itemIndex As Integer
                ' Items 1 through SelectedIndex are pushed in order, so the deepest folder ends up
                ' on top. For items [Root, A, B], selecting 2 pushes A and B (Root\A\B), and
                ' selecting 0 leaves the stack empty.
                For itemIndex = 1 To _pathComboBox.SelectedIndex
                    _currentFolderOffset.Push(_pathComboBox.Items(itemIndex).ToString)
                Next itemIndex
            End If
            UpdateMyTemplateListView()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _pathComboBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _pathComboBox.DrawItem
        Try
            ' Simple item-drawer.  Draws something like this:
            '
            '
            'C:\Temp1    
            '  ^C:\Temp2  
            '    ^my Folder
            '        ^Solrato Methods
            '

            Dim baseX = e.Index * 8
            Dim newRectangle As Rectangle
            Dim linePen As Pen
            Dim imageToDraw As Image
            Dim LineRect As Rectangle
            Dim centerOfLine As Integer
            Dim LinePoints() As Point
            Dim ForeBrush As Brush

            ' Draw background of item - this will include the focus rectangle if we need it
            e.DrawBackground()

            ' Draw item
            If _pathComboBox.Items.Count = 0 OrElse e.Index < 0 Then
                '  Nothing to draw - this should never happen but just in case
                e.DrawFocusRectangle()
                Return
            ElseIf e.Index = 0 Then
                ' This is either the root folder (if 0) or the Solrato Methods box
                newRectangle = New Rectangle(baseX + e.Bounds.X, e.Bounds.Y, _templatesImageList.ImageSize.Width, _templatesImageList.ImageSize.Height)
                imageToDraw = _templatesImageList.Images.Item(0)

            Else
                ' This box represents a subfolder under the root folder.  We
                ' start drawing line segments here
                LineRect = e.Bounds
                linePen = New Pen(Color.Black, 1)
                centerOfLine = LineRect.X + baseX - _templatesImageList.ImageSize.Width
                newRectangle = New Rectangle(centerOfLine, LineRect.Y, _templatesImageList.ImageSize.Width, _templatesImageList.ImageSize.Height)

                LinePoints = New Point() {New Point(centerOfLine, LineRect.Y), _
                                            New Point(centerOfLine, LineRect.Y + LineRect.Height), _
                                            New Point(LineRect.X + baseX, LineRect.Y + LineRect.Height), _
                                            New Point(LineRect.X + baseX, LineRect.Y + LineRect.Height - 4), _
                                            New Point(LineRect.X + baseX - 3, LineRect.Y + LineRect.Height), _
                                            New Point(LineRect.X + baseX, LineRect.Y + LineRect.Height + 4)}


                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.DrawCurve(linePen, LinePoints)
                linePen.Dispose()
                imageToDraw = _templatesImageList.Images.Item(2)
            End If

            e.Graphics.DrawImage(imageToDraw, newRectangle)

            ' Set the background color for text depending on what is selected
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ForeBrush = SystemBrushes.HighlightText
            Else
                ForeBrush = SystemBrushes.WindowText
            End If
            e.Graphics.DrawString(_pathComboBox.Items(e.Index).ToString, _pathComboBox.Font, ForeBrush, newRectangle.Right, e.Bounds.Y)

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _pathComboBox_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles _pathComboBox.MeasureItem
        Try
            ' Measures the selectable item in the path combo box
            ' so that the "_pathComboBox_DrawItem" routine has proper
            ' direction on what to draw
            ' e.ItemWidth - This it the width of the item.  Measure the string and add
            Dim size As SizeF
            ' Measure the string, and adjust for the special way this listbox is displayed. We want a line like:
            ' x:\abc
            '    \Def
            '        \Ghi
            ' and the way this works is that we want every item lower to be indented 8 logical units and
            ' TO extended by 2 logical units per level (so the width adds "Height * 2" in that regard
            size = e.Graphics.MeasureString(_pathComboBox.Items(e.Index).ToString, _pathComboBox.Font)
            e.ItemHeight = size.Height
            ' Index 2 with a text height of 15 and width of 60 gives 16 + 30 + 60 = 106.
            e.ItemWidth = (e.Index * 8) + (CInt(size.Height) * 2) + CInt(size.Width)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub _upOneLevelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _upOneLevelButton.Click
        Try
            OpenFolder("..")
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub

    Private Sub _renameMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _renameMenuItem.Click
        Try
            If IsSolratoMethodsDirectorySelected() Then
                Return ' Do not allow any adjustments on root solrato methods folder
            End If
            If _inSolratoMethodsDirectory Then Return
            If _myTemplatesListView.SelectedItems.Count > 0 Then
                RenameItem(_myTemplatesListView.SelectedItems(0).Text)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

    Private Sub _deleteMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _deleteMenuItem.Click
        Try
            If IsSolratoMethodsDirectorySelected() Then
                Return ' Do not allow any adjustments on root solrato methods folder
            End If
            If _inSolratoMethodsDirectory Then Return
            If _myTemplatesListView.SelectedItems.Count > 0 Then
                DeleteItem(_myTemplatesListView.SelectedItems(0).Text)
            End If
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try
    End Sub

#End Region

#Region "Other Event Handlers"

    Private Sub browseForTemplate()
        Try
            Dim oFileDialog As OpenFileDialog

            oFileDialog = New OpenFileDialog
            oFileDialog.CheckFileExists = True
            oFileDialog.DereferenceLinks = True
            oFileDialog.Multiselect = False
            oFileDialog.ValidateNames = True
            oFileDialog.Title = "Browse for Template"
            oFileDialog.Filter = GetCurrentFileSelectFilter()

            If (_inSolratoMethodsDirectory) Then
                oFileDialog.InitialDirectory = GetTemplateFolder()
            Else
                oFileDialog.InitialDirectory = GetCurrentDirectory()
            End If
            oFileDialog = Nothing

            Dim parentDirectory = System.IO.Directory.GetParent(_installDirectory).FullName
            ' ReadXML appends to the tree without clearing it, so it runs while _firstTime is set,
            ' and again in the styles whose rebuild clears the tree.
            If _firstTime OrElse _dialogStyle <> SelectTemplateDialogStyle.EditMethod Then
                ReadXML(_METHOD_DEFINITION_FILE_PATH)
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(mainForm_gb, ex)
        End Try
    End Sub

    Private Sub _solratoTemplatesTreeView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solratoTemplatesTreeView.Enter
        Try
            InitializeDialog(SelectTemplateDialogStyle.EditWizard)
            ' Didn't think that we should enable the open button if we didn't have
            ' a most recent selection 
            _solratoTemplatesOpenButton.Enabled = Not IsSolratoMethodsDirectorySelected()
            _myTemplatesOpenButton.Enabled = False
            _myTemplatesListView.SelectedItems.Clear()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _solratoTemplatesTreeView_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _solratoTemplatesTreeView.KeyPress
        ' Keys.Enter is 13, the carriage return character, so Enter acts like a double-click.
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then ' Enter key
            _solratoTemplatesTreeView_DoubleClick(sender, e)
        End If
    End Sub

    Private Sub _solratoTemplatesTreeView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _solratoTemplatesTreeView.Leave
        Try
            _solratoTemplatesOpenButton.Enabled = False
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Constructor "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.    
    End Sub

#End Region

#Region "New File Open Menu"

    ' This is one common function that is called instead of showing the SelectTemplateDialogBox
    Sub collectInformationAndOpenMethodBuilder()
        Dim dialogStyle = _dialogStyle
        Try
            ' An empty name means no file was chosen; the current wizard starts a new template
            ' instead.
            If (_returnedFileName.Length > 0) Then
                ' Look at case where user Opens an existing file
                If dialogStyle = SelectTemplateDialogStyle.EditMethod Or dialogStyle = SelectTemplateDialogStyle.RunMethod Then

                    Dim xmlFile As New XmlBagCollection(_returnedFileName) ' Get information from file.
                    ' _inSolratoMethodsDirectory is also set by the Browse button, so files
                    ' picked there lose their file name as well and are saved as new methods.
                    If (_inSolratoMethodsDirectory) Then
                        ' Solrato Methods cannot have defined template names.  Thus, if opened from a Solrato
                        ' Method, rename as if it is a new method.
                        xmlFile.ClearFileName()
                    End If

                    ' If the file's subtype differs from the chosen wizard, the file is retagged
                    ' and loses its file name, so saving creates a new template instead of
                    ' overwriting the imported one.
                    If _currentWizard.Id <> xmlFile.SubType Then
                        UsageLog.IncrementCustomValue("Method Builder", "Import-" + xmlFile.SubType + "-templates", 1)
                        xmlFile.SubType = _currentWizard.Id       ' Make new wizard look exactly like old one
                        xmlFile.ClearFileName()             ' ... Except it doesn't have a file name

                    End If

                    ' This runs after the subtype rewrite and the usage count, so a template from
                    ' another product is still counted before it is rejected. The product string
                    ' must match exactly, including case.
                    If Not String.Equals(xmlFile.Software, "Solrato S200 Control Software") Then
                        ControlSoftware.MessageBox( _
                            "The template was created for a different Solrato product and cannot be used in Solrato S200.", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    ' user opens a file.  Yeah, bring it up
                    _currentWizard.StartWizard(_wizardMode, xmlFile)

                Else
                    Dim xmlFile As New XmlBagCollection(_returnedFileName) ' Get information from file.
                    ' The wizard styles choose the wizard from the file's own SubType, not from
                    ' _currentWizard.
                    Dim newWizard As WizardDefinition = ApplicationManager.Wizards.GetWizard(xmlFile.SubType)
                    If Not String.Equals(xmlFile.Software, "Solrato S200 Control Software") Then
                        ControlSoftware.MessageBox( _
                            "The template was created for a different Solrato product and cannot be used in Solrato S200.", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    newWizard.StartWizard(_wizardMode, xmlFile)
                End If
            Else

                'Create New File
                _currentWizard.StartWizard(_wizardMode)

            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me.ParentForm, ex)

        End Try

        ' This is reached after a wizard starts or after a caught exception. The two rejection
        ' paths above return first and leave the state as it was.
        ForceEmptyAndReset()
    End Sub

    Sub ForceEmptyAndReset()
        ' Force fields to read from disk
        _fileExtensionAndWizardNameMap = Nothing

        'Force the display to be reset so that it is ordered alphabetically
        _solratoTemplatesTreeView.SelectedNode = Nothing
        ' The state returns to My Templates mode, so the method styles no longer clear file names.
        _inSolratoMethodsDirectory = False
        InitializeDialog(_dialogStyle)

    End Sub

#End Region

End Class
