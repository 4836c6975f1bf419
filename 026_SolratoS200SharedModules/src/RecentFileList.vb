' Keeps a most-recent-first list of file paths in the current user's registry, under a per-product
' "Recent File List" subkey, and mirrors the list into the menu items attached to it. The
' constructor loads values File1, File2 and onward up to the maximum. AddFile and AddFileInEval
' move a path to the front, rewrite the registry and refresh the captions of classic MenuItem or
' ToolStripMenuItem entries respectively. Menu items map to list entries by the order in which
' they were attached, so the first attached item shows the most recent file.
Imports Microsoft.Win32
Imports System.Collections.Specialized
Imports System.IO

Public Class RecentFileList
    ''' <summary>
    ''' Declares the comdlg32 GetFileTitleA function, which returns the title part of a path.
    ''' GetFileTitle wraps it with a two-call buffer-sizing sequence.
    ''' </summary>
    Private Declare Function APIGetFileTitle Lib "comdlg32.dll" _
            Alias "GetFileTitleA" (ByVal fileName As String, _
            ByVal fileTitle As String, ByVal maxLength As Short) As Short

    Dim _recentFileList As StringCollection
    ''' <summary>
    ''' Every entry here must be of the kind that the update method casts to, because the cast
    ''' happens before the Try block and a mismatched item throws there.
    ''' </summary>
    Dim _menuItems As New ArrayList
    Dim _maxListLength As Integer
    Dim _productRegistryKey As String

    ''' <summary>
    ''' The maximum limits how many values are loaded and how many are written back to the registry.
    ''' AddFile does not shorten the in-memory list itself.
    ''' </summary>
    Public Sub New(ByVal productName As String, Optional ByVal maxNumberOfListItems As Integer = 4)
        _productRegistryKey = productName
        _maxListLength = maxNumberOfListItems
        LoadKeys()
    End Sub

    Public Sub AddMenuItem(ByVal menuItem As System.Windows.Forms.MenuItem)
        _menuItems.Add(menuItem)
        UpdateMenuItems()
    End Sub

    Public Sub AddMenuItem(ByVal menuItem As System.Windows.Forms.ToolStripMenuItem)
        _menuItems.Add(menuItem)
        UpdateToolStripMenuItems()
    End Sub

    Public Sub AddFile(ByVal fileName As String)
        ' StringCollection comparison is exact, so two paths that differ only in letter case are
        ' kept as separate entries.
        If _recentFileList.Contains(fileName) Then
            _recentFileList.Remove(fileName)
        End If
        _recentFileList.Insert(0, fileName)
        SaveKeys()
        ' AddFile refreshes through the classic MenuItem path, and AddFileInEval refreshes through
        ' the ToolStripMenuItem path, so callers choose the method that matches the kind of item
        ' they attached.
        UpdateMenuItems()
    End Sub

    Public Sub AddFileInEval(ByVal fileName As String)
        If _recentFileList.Contains(fileName) Then
            _recentFileList.Remove(fileName)
        End If
        _recentFileList.Insert(0, fileName)
        SaveKeys()
        UpdateToolStripMenuItems()
    End Sub

    ''' <summary>
    ''' Index 0 is the most recent file.
    ''' </summary>
    Default Public ReadOnly Property FileName(ByVal index As Integer) As String
        Get
            Return _recentFileList(index).ToString
        End Get
    End Property

    ''' <summary>
    ''' Finds fromMenu among the attached items by reference and returns the file at the same
    ''' position. It returns Nothing when the item was never attached.
    ''' </summary>
    Default Public ReadOnly Property FileName(ByVal fromMenu As MenuItem) As String
        Get
            Dim index As Integer = 0
            For Each menuItem As MenuItem In _menuItems
                If menuItem Is fromMenu Then Return _recentFileList(index).ToString
                index += 1
            Next
            Return Nothing
        End Get
    End Property

    Private Sub LoadKeys()
        Dim index, max As Integer
        Dim name, value As String
        Dim regKey As RegistryKey

        _recentFileList = New StringCollection
        regKey = Registry.CurrentUser.OpenSubKey( _
                    "Software\Solrato\" & _productRegistryKey & "\Recent File List")
        If Not regKey Is Nothing Then
            max = _maxListLength
            ' Reading stops at the first missing or empty FileN value, so a gap ends the list even
            ' if higher-numbered values exist.
            For index = 1 To max Step 1
                value = regKey.GetValue("File" & index.ToString, "").ToString
                If value.Length = 0 Then Exit For
                _recentFileList.Add(value)
            Next
        End If
    End Sub
    Private Sub SaveKeys()
        Dim value As String
        Dim key As String
        Dim regKey As RegistryKey
        Dim index As Integer
        Dim restKeys As New StringCollection

        regKey = Registry.CurrentUser.OpenSubKey( _
                "Software\Solrato\" & _productRegistryKey & "\Recent File List", True)

        ' The subkey is created when it is absent, so the first save for a product succeeds.
        If regKey Is Nothing Then regKey = Registry.CurrentUser.CreateSubKey( _
                "Software\Solrato\" & _productRegistryKey & "\Recent File List")

        ' All existing value names are collected so that every name not rewritten below is deleted
        ' afterwards. This covers File entries beyond the new count, such as File4 after the
        ' maximum was lowered, and any other value stored in the subkey.
        restKeys.AddRange(regKey.GetValueNames)

        index = 1
        For Each value In _recentFileList
            If index > _maxListLength Then Exit For
            key = "File" & index.ToString
            regKey.SetValue(key, value)
            If restKeys.IndexOf(key) >= 0 Then restKeys.Remove(key)
            index += 1
        Next

        For Each key In restKeys
            regKey.DeleteValue(key, False)
        Next
    End Sub

    Private Sub UpdateMenuItems()
        Dim fileName As String
        Dim menuItem As MenuItem
        Dim index As Integer

        For index = 0 To _menuItems.Count - 1
            menuItem = CType(_menuItems(index), MenuItem)
            Try
                ' Items without a matching file are blanked, hidden and disabled rather than
                ' removed, which keeps item positions aligned with list indices.
                If index >= _recentFileList.Count Then
                    menuItem.Text = ""
                    menuItem.Visible = False
                    menuItem.Enabled = False
                Else
                    fileName = _recentFileList(index).ToString
                    ' The caption looks like "&1. C:\...\src\main.vb": the ampersand turns the
                    ' number into an access key, and the path is shortened to 49 characters.
                    menuItem.Text = "&" & (index + 1) & ". " & AbbreviateFileName(fileName, 49)
                    menuItem.Enabled = True
                    menuItem.Visible = True
                End If
            Catch ex As Exception
                ' Any failure while building one caption hides that item and does not stop the
                ' update of the remaining items.
                menuItem.Text = ""
                menuItem.Visible = False
                menuItem.Enabled = False
            End Try
        Next index
    End Sub

    Private Sub UpdateToolStripMenuItems()
        Dim fileName As String
        Dim menuItem As ToolStripMenuItem
        Dim index As Integer

        For index = 0 To _menuItems.Count - 1
            menuItem = CType(_menuItems(index), ToolStripMenuItem)
            Try
                If index >= _recentFileList.Count Then
                    menuItem.Text = ""
                    menuItem.Visible = False
                    menuItem.Enabled = False
                Else
                    fileName = _recentFileList(index).ToString
                    menuItem.Text = "&" & (index + 1) & ". " & AbbreviateFileName(fileName, 49)
                    menuItem.Enabled = True
                    menuItem.Visible = True
                End If
            Catch ex As Exception
                menuItem.Text = ""
                menuItem.Visible = False
                menuItem.Enabled = False
            End Try
        Next index
    End Sub

    ''' <summary>
    ''' Shortens a path to at most maxCharacters by keeping the root plus "...", then prefixing the
    ''' title with as many trailing directories as still fit. For example, a 60-character
    ''' "C:\a\b\...\proj\src\main.vb" becomes "C:\...\proj\src\main.vb" once the next directory
    ''' would push it past 49.
    ''' </summary>
    Private Function AbbreviateFileName(ByVal fileName As String, ByVal maxCharacters As Integer) As String
        Dim root As String
        Dim directory As String
        Dim title As String

        Try
            If fileName.Length <= maxCharacters Then Return fileName
            root = Path.GetPathRoot(fileName)
            title = GetFileTitle(fileName)
            directory = fileName.Substring(root.Length)
            directory = Path.GetDirectoryName(directory)
            root = root & "..." & Path.DirectorySeparatorChar

            ' When the root, "..." and the title leave no room for a directory, the root is
            ' dropped if it would leave fewer than 8 characters. The title is then cut so that
            ' title plus "..." ends exactly at maxCharacters.
            If root.Length + title.Length + 4 > maxCharacters Then
                If root.Length + 8 > maxCharacters Then root = ""
                If root.Length + title.Length > maxCharacters Then
                    title = title.Substring(0, maxCharacters - root.Length - 3) & "..."
                End If
                Return root & title
            End If

            ' Directories are taken from the innermost outward, and the loop stops at the first
            ' one that does not fit, so the kept directories are always a contiguous tail of the
            ' path.
            Do While directory <> ""
                Dim dirName As String = Path.GetFileName(directory)
                directory = Path.GetDirectoryName(directory)

                If root.Length + title.Length + 1 + dirName.Length > maxCharacters Then
                    Return root & title
                Else
                    title = dirName & Path.DirectorySeparatorChar & title
                End If

            Loop

            Return root & title

        Catch ex As Exception
            ' Any exception inside the abbreviation yields this fixed caption, so a malformed path
            ' never breaks a menu update.
            Return "Bad file name"
        End Try

    End Function 'AbbreviateFileName

    ' Call the API to get the rolled up file name
    Private Function GetFileTitle(ByVal fileName As String) As String
        Dim returnValue As Short
        Dim fileTitle As String
        Dim nullPos As Integer

        ' comdlg32 exists on Windows only.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return Path.GetFileName(fileName)
        fileTitle = " "
        ' The first call passes a zero length, so the API reports the required buffer size as a
        ' positive return value. The second call then fills a buffer of that many null characters.
        returnValue = APIGetFileTitle(fileName, fileTitle, 0)
        If returnValue > 0 Then
            fileTitle = New String(vbNullChar, returnValue)
            returnValue = APIGetFileTitle(fileName, fileTitle, CType(fileTitle.Length, Short))
        End If
        ' A return value of zero means success, and the title is cut at its first null terminator.
        ' Any other result falls back to Path.GetFileName.
        If returnValue = 0 Then
            nullPos = fileTitle.IndexOf(ControlChars.NullChar)
            If nullPos > 0 Then fileTitle = fileTitle.Substring(0, nullPos)
            Return fileTitle
        Else
            Return Path.GetFileName(fileName)
        End If
    End Function 'GetFileTitle

End Class
