' Keeps one modeless find-and-replace window attached to a TextBox, held in a shared field that
' each Show call closes and recreates. Shared fields carry the recent find and replace entries,
' the match options and the last window position from one window to the next. A Find click with no
' active search runs PerformSearch, which lists every match start, beginning at the caret and
' wrapping to the text before it. FindNext then takes these positions one by one from the front
' and selects each. ReplaceText shifts the positions still listed after each edit, and ResetSearch
' drops the list when the text, the options or the caret change, so the next Find searches again.
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized

'- Modify DialogBox.FindAndReplaceDialogBox in .NET-CF
Public Class FindAndReplaceDialogBox

#Region " Methods - Public Static"

    '----------------------------------------------------------------------------------------------------
    ' Modify DialogBox.FindAndReplaceDialogBox.ShowFindDialogBox
    '----------------------------------------------------------------------------------------------------
    Public Shared Sub ShowFindDialogBox(ByVal parent As Form, ByVal editor As TextBox)

        ' Any exception during setup is shown in the exception dialog instead of reaching the
        ' caller.
        Try

            ' Only one window exists at a time, so an open one is closed before a new one is
            ' built. The shared history, options and position outlive it.
            If Not _instance_st Is Nothing Then
                CloseDialogBox()
            End If

            ' Keep highlighting when in background.
            editor.HideSelection = False

            ' _textEditor must be set before Initialize, which reads the editor's selection.
            ' Formatting must come before positioning, because the clamp in SetupDialogBoxPosition
            ' uses the Height that the Format call sets.
            _instance_st = New FindAndReplaceDialogBox
            _instance_st.Owner = parent
            _instance_st._textEditor = editor

            ' This change allows the find window to have its own window on the toolbar.
            _instance_st.ShowInTaskbar = True

            _instance_st.Initialize()
            _instance_st.FormatFindDialog()
            _instance_st.SetupDialogBoxPosition(parent)

            _instance_st.Show()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify DialogBox.FindAndReplaceDialogBox.ShowReplaceDialogBox
    '----------------------------------------------------------------------------------------------------
    Public Shared Sub ShowReplaceDialogBox(ByVal parent As Form, ByVal editor As TextBox)

        Try
            ' Same sequence as ShowFindDialogBox, except that the replace layout is applied before
            ' positioning.
            If Not _instance_st Is Nothing Then
                CloseDialogBox()
            End If

            editor.HideSelection = False

            _instance_st = New FindAndReplaceDialogBox
            _instance_st.Owner = parent
            _instance_st._textEditor = editor

            ' This change allows the find window to have its own window on the toolbar.
            _instance_st.ShowInTaskbar = True

            _instance_st.Initialize()
            _instance_st.FormatReplaceDialog()
            _instance_st.SetupDialogBoxPosition(parent)

            _instance_st.Show()

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(ex)
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify CloseDialogBox
    '----------------------------------------------------------------------------------------------------
    Public Shared Sub CloseDialogBox()
        If Not _instance_st Is Nothing Then
            _instance_st.Close()
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify ResetSearch
    '----------------------------------------------------------------------------------------------------
    Public Shared Sub ResetSearch()

        ' While ReplaceText writes SelectedText the editor raises TextChanged. The _replacingText
        ' check keeps the match list alive through that edit so that Replace and Replace All can
        ' go on to the next match.
        If Not _instance_st Is Nothing AndAlso Not _instance_st._replacingText Then
            _instance_st._matchIndexArray = Nothing
            _instance_st.UpdateUserInterface()
        End If

    End Sub

#End Region

#Region " Methods - Static Private"

    '----------------------------------------------------------------------------------------------------
    ' Modify Member variables
    '----------------------------------------------------------------------------------------------------
    Private Shared _instance_st As FindAndReplaceDialogBox
    ''' <summary>
    ''' Recent entries, newest at index 0; UpdateComboList keeps each list at no more than 100
    ''' entries.
    ''' </summary>
    Private Shared _findWhatCollection_st As New StringCollection
    Private Shared _replaceWithCollection_st As New StringCollection
    Private Shared _matchCase_st As Boolean
    Private Shared _matchWholeWord_st As Boolean
    ''' <summary>
    ''' (-1, -1) marks that no position is stored yet, so the first window is centred on its parent.
    ''' </summary>
    Private Shared _lastDialogBoxPosition_st As New System.Drawing.Point(-1, -1)

#End Region

#Region " Control - Properties"

    '----------------------------------------------------------------------------------------------------
    ' Modify _textEditor
    '----------------------------------------------------------------------------------------------------
    Private WithEvents _textEditor As System.Windows.Forms.TextBox

#End Region

#Region " Methods - Constructor/Destructor/Dispose"

    '----------------------------------------------------------------------------------------------------
    ' Modify FindAndReplaceDialogBox.New
    '----------------------------------------------------------------------------------------------------
    Public Sub New()

        InitializeComponent()

    End Sub

#End Region

#Region " Methods - Private - Dialog Box Formatting"

    '----------------------------------------------------------------------------------------------------
    ' Modify Initialize
    '----------------------------------------------------------------------------------------------------
    Private Sub Initialize()

        Dim s As String

        'Add recent entries to combo boxes.
        With _findWhatComboBox.Items
            ' The combo box is rebuilt from the shared history on each new window.
            .Clear()
            For Each s In _findWhatCollection_st
                .Add(s)
            Next
            ' if the textbox does not contain multiple lines then adjust the selection.
            If _textEditor.SelectedText.IndexOf(Chr(10)) = -1 Then
                _findWhatComboBox.Text = _textEditor.SelectedText
            Else ' the text box contains multiple lines, thus do not include them.
                If .Count > 0 Then
                    _findWhatComboBox.SelectedIndex = 0
                Else
                    _findWhatComboBox.Text = ""
                End If
            End If
        End With

        With _replaceWithComboBox.Items
            .Clear()
            For Each s In _replaceWithCollection_st
                .Add(s)
            Next

            ' The replace box starts with the most recent replacement, if any.
            If .Count > 0 Then
                _replaceWithComboBox.SelectedIndex = 0
            Else
                _replaceWithComboBox.Text = ""
            End If
        End With

        'Set options.
        _matchCaseCheckBox.Checked = _matchCase_st
        ' Setting Checked may raise CheckedChanged, whose handler calls ResetSearch and stores the
        ' same value back.
        _matchWholeWordCheckBox.Checked = _matchWholeWord_st

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify FormatFindDialog
    ' - Changed window Height layout
    '----------------------------------------------------------------------------------------------------
    Private Sub FormatFindDialog()

        ' Find-only layout: replace rows are hidden and the options sit straight under the find
        ' row. The close panel goes under the button that expands to the replace layout.
        _replacePanel.Visible = False
        _replaceButtonsPanel.Visible = False
        _replaceDropDownButton.Visible = True
        _optionsPanel.Location = New Point(_findPanel.Left, _findPanel.Bottom)
        _optionsPanel.BringToFront()
        _closePanel.Location = New Point(_replaceDropDownButton.Left, _replaceDropDownButton.Bottom)

        'Extend dialog box to a certain height to match size of controls on dialog box.
        Height += (-ClientSize.Height) + System.Math.Max(_optionsPanel.Bottom, _closePanel.Bottom)

        UpdateUserInterface()

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify FormatReplaceDialog
    ' - Changed window Height layout
    '----------------------------------------------------------------------------------------------------
    Private Sub FormatReplaceDialog()

        ' Replace layout stacks the find row, then the replace row, then the options. The replace
        ' buttons go under the Find button and the close panel goes under them.
        _replacePanel.Visible = True
        _replaceButtonsPanel.Visible = True
        _replaceDropDownButton.Visible = False

        _replacePanel.Location = New Point(_findPanel.Left, _findPanel.Bottom)
        _replaceButtonsPanel.Location = New Point(_findButton.Left, _findButton.Bottom)
        _optionsPanel.Location = New Point(_replacePanel.Left, _replacePanel.Bottom)
        _optionsPanel.BringToFront()
        _closePanel.Location = New Point(_replaceButtonsPanel.Left, _replaceButtonsPanel.Bottom)

        'Extend dialog box to a certain height to match size of controls on dialog box.
        Height += (-ClientSize.Height) + System.Math.Max(_optionsPanel.Bottom, _closePanel.Bottom)

        ' Also used when the drop-down button expands an open find window, so the height is
        ' recomputed from the current client size.
        UpdateUserInterface()

    End Sub

#End Region

#Region " Methods - Private - Dialog Box Positioning"

    '----------------------------------------------------------------------------------------------------
    ' Modify SetupDialogBoxPosition
    ' - Removed the call to Parent.ScreenToClient()
    ' - Uses the parent's bounds, which are already in screen coordinates
    '----------------------------------------------------------------------------------------------------
    Private Sub SetupDialogBoxPosition(ByVal parent As Form)

        Dim screenRectangle As Rectangle
        Dim workingArea As Rectangle

        ' First placement centres the window on the parent, using integer division. Example:
        ' parent left 100 and width 800 with a dialog width of 300 gives X = 100 + (400 - 150) =
        ' 350.
        If _lastDialogBoxPosition_st.X = -1 AndAlso _lastDialogBoxPosition_st.Y = -1 Then

            screenRectangle = New Rectangle(parent.Location, parent.Size)

            _lastDialogBoxPosition_st.X = screenRectangle.Left + (screenRectangle.Width \ 2 - Width \ 2)
            _lastDialogBoxPosition_st.Y = screenRectangle.Top + (screenRectangle.Height \ 2 - Height \ 2)

        End If

        ' The stored position is pulled back inside the parent's screen working area. Right and
        ' bottom are clamped before left and top, so a window larger than the area ends up aligned
        ' to the area's left and top edges.
        workingArea = Screen.GetWorkingArea(parent)
        If (_lastDialogBoxPosition_st.X + Width) > workingArea.Right Then
            _lastDialogBoxPosition_st.X = workingArea.Right - Width
        End If

        If _lastDialogBoxPosition_st.X < workingArea.Left Then
            _lastDialogBoxPosition_st.X = workingArea.Left
        End If

        If (_lastDialogBoxPosition_st.Y + Height) > workingArea.Bottom Then
            _lastDialogBoxPosition_st.Y = workingArea.Bottom - Height
        End If

        If _lastDialogBoxPosition_st.Y < workingArea.Top Then
            _lastDialogBoxPosition_st.Y = workingArea.Top
        End If

        ' The clamped value stays in the shared field, and OnClosing later overwrites it with the
        ' final location.
        Location = _lastDialogBoxPosition_st

    End Sub

#End Region

#Region " Methods - Private - Searching and Replacement"

    ''' <summary>
    ''' Wraps the position in a reference type so that the For Each in AdjustMatchIndexes can change
    ''' entries in place; boxed Integers in an ArrayList could not be updated through the loop
    ''' variable.
    ''' </summary>
    Private Class MatchIndex

        Public Index As Integer

        Public Sub New(ByVal indexValue As Integer)
            Index = indexValue
        End Sub

    End Class

    ''' <summary>
    ''' Nothing means no active search. An empty list means every match has been visited, and the
    ''' next FindNext turns it into Nothing.
    ''' </summary>
    Private _matchIndexArray As ArrayList
    Private _lastEditorPosition As Integer
    Private _replacingText As Boolean
    ''' <summary>
    ''' Edit-control message that scrolls the caret into view.
    ''' </summary>
    Private Const EM_SCROLLCARET As Int32 = &HB7

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, _
                            ByVal wParam As Int32, ByVal lParam As Int32) As Int32

    '----------------------------------------------------------------------------------------------------
    ' Modify UpdateUserInterface
    ' - Added conditions for enable of the Replace and ReplaceAll
    '----------------------------------------------------------------------------------------------------
    Private Sub UpdateUserInterface()

        ' Replace is enabled only during an active search while the editor selection equals the
        ' find text. The comparison ignores case unless Match Case is checked.
        _findButton.Enabled = _findWhatComboBox.Text <> "" AndAlso _textEditor.Enabled
        _replaceDropDownButton.Enabled = _textEditor.Enabled
        _replaceButton.Enabled = _findWhatComboBox.Text <> "" AndAlso _
                                 Not _matchIndexArray Is Nothing AndAlso _
                                 String.Compare(_textEditor.SelectedText, _findWhatComboBox.Text, Not _matchCaseCheckBox.Checked) = 0 AndAlso _
                                 _textEditor.Enabled
        _replaceAllButton.Enabled = _findWhatComboBox.Text <> "" AndAlso _textEditor.Enabled

    End Sub

    ''' <summary>
    ''' Moves newValue to the front of the history unless it is already there; copies further down
    ''' are left in place. Both the shared collection and this window's combo box get the new entry.
    ''' </summary>
    Private Sub UpdateComboList(ByVal newValue As String, _
                                ByVal comboBox As ComboBox, _
                                ByVal recentCollection As StringCollection)

        Try

            With recentCollection
                If .Count > 0 Then
                    If .Item(0) <> newValue Then
                        .Insert(0, newValue)
                        comboBox.Items.Insert(0, newValue)
                    End If
                    ' Trims the oldest entry once the shared collection passes 100 entries; the
                    ' combo box items are not trimmed here.
                    If .Count > 100 Then .RemoveAt(.Count - 1)
                Else
                    .Add(newValue)
                    comboBox.Items.Add(newValue)
                End If
            End With
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Adds updateOffset to every stored position at or after fromIndex. Example: fromIndex 8 and
    ''' offset 2 turn positions 5 and 12 into 5 and 14.
    ''' </summary>
    Private Sub AdjustMatchIndexes(ByVal fromIndex As Integer, ByVal updateOffset As Integer)

        Dim i As MatchIndex
        If _matchIndexArray.Count > 0 Then
            For Each i In _matchIndexArray
                If i.Index >= fromIndex Then
                    i.Index += updateOffset
                End If
            Next i
        End If

    End Sub

    ''' <summary>
    ''' The text is padded with one space on each side so that the whole-word pattern, which needs
    ''' whitespace around the term, can also match at the very start and end. Whole-word matching
    ''' therefore treats only whitespace and the text ends as word borders.
    ''' </summary>
    Private Sub PerformSearch(ByVal findWhat As String, ByVal matchCase As Boolean, ByVal matchWord As Boolean)

        ' Get text from editor and current search options.
        Dim currentText As String = String.Format(" {0} ", _textEditor.Text)
        ' Escaping makes the find text match literally, including characters such as . or *.
        Dim currentPattern As String = Regex.Escape(findWhat)

        If (matchWord) Then currentPattern = String.Format("\s{0}\s", currentPattern)

        Dim options As RegexOptions = RegexOptions.Multiline
        ' Case-insensitive matching is added only when Match Case is off.
        If Not (matchCase) Then options = options Or RegexOptions.IgnoreCase

        ' Create collection of found matches.
        Dim matchCollection As MatchCollection = Regex.Matches(currentText, currentPattern, options)

        ' Create collection of match indexes for active search.
        Dim selectionStart As Integer = _textEditor.SelectionStart
        ' Maps a match position in the padded text back to an editor position. A plain match is
        ' one further along because of the leading space, so -1 is used. A whole-word match begins
        ' at the whitespace before the word, which cancels the padding, so 0 is used. Example: in
        ' "a cat", the padded " a cat " has "cat" at 3 and "\scat\s" at 2, and both map to editor
        ' position 2.
        Dim indexOffset As Integer = -1

        If (matchWord) Then indexOffset += 1

        _matchIndexArray = New ArrayList

        Dim m As Match
        ' Two passes put matches at or after the caret first, in text order, then those before it.
        ' Example: caret 10 and matches at 4, 12 and 20 give the order 12, 20, 4, so searching
        ' runs forward from the caret and wraps once.
        For Each m In matchCollection
            If (m.Index + indexOffset) >= selectionStart Then
                _matchIndexArray.Add(New MatchIndex(m.Index + indexOffset))
            End If
        Next

        For Each m In matchCollection

            If (m.Index + indexOffset) < selectionStart Then
                _matchIndexArray.Add(New MatchIndex(m.Index + indexOffset))
            End If
        Next

    End Sub

    Private Sub FindNext()

        ' Takes the front position, removes it and selects a run as long as the find text.
        If _matchIndexArray.Count > 0 Then
            Dim index As Integer = CType(_matchIndexArray.Item(0), MatchIndex).Index
            _matchIndexArray.RemoveAt(0)

            _textEditor.SelectionStart = index
            _textEditor.SelectionLength = _findWhatComboBox.Text.Length
            _textEditor.Select()

            ' Scroll to caret position (for .NET CF textboxes).
            SendMessage(_textEditor.Handle, EM_SCROLLCARET, 0, 0)
        Else
            ' With nothing left the list becomes Nothing, which callers read as the end of the
            ' search. The next Find starts a fresh search from the current caret.
            _matchIndexArray = Nothing
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify ReplaceText
    ' - Set _replacingText variable to true during text replacement.
    '----------------------------------------------------------------------------------------------------
    Private Sub ReplaceText()

        ' The offset must be taken before the edit. Example: replacing "cat" with "tiger" gives 2,
        ' and later matches move two characters right.
        Dim offset As Integer = _replaceWithComboBox.Text.Length - _findWhatComboBox.Text.Length

        ' The guard must surround the SelectedText assignment, because that assignment raises
        ' TextChanged.
        _replacingText = True
        _textEditor.SelectedText = _replaceWithComboBox.Text
        _replacingText = False

        ' After SelectedText is set the caret sits just past the inserted text. Only matches from
        ' the end of the replaced term on move, and earlier positions stay valid.
        AdjustMatchIndexes(_textEditor.SelectionStart - offset, offset)

    End Sub

#End Region

#Region " Control Event Handlers"

    ''' <summary>
    ''' The active search is dropped before the new option is stored, so the next Find uses the new
    ''' setting.
    ''' </summary>
    Private Sub _matchCaseCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _matchCaseCheckBox.CheckedChanged

        Try
            ResetSearch()
            _matchCase_st = _matchCaseCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the match-case handler, for the whole-word option.
    ''' </summary>
    Private Sub _matchWholeWordCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _matchWholeWordCheckBox.CheckedChanged
        Try
            ResetSearch()
            _matchWholeWord_st = _matchWholeWordCheckBox.Checked
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any change of the find text ends the active search.
    ''' </summary>
    Private Sub _findWhatComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _findWhatComboBox.TextChanged
        Try
            ResetSearch()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _findButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _findButton.Click

        Try

            ' A new search runs only when none is active; otherwise this click moves to the next
            ' listed match.
            If _matchIndexArray Is Nothing Then

                PerformSearch(_findWhatComboBox.Text, _matchCaseCheckBox.Checked, _matchWholeWordCheckBox.Checked)
                ' The term enters the history once per new search, not on every Find Next.
                UpdateComboList(_findWhatComboBox.Text, _findWhatComboBox, _findWhatCollection_st)

                ' When nothing matched, the empty list is left in place and nothing is selected.
                If _matchIndexArray.Count <= 0 Then
                    UpdateUserInterface()
                    MyMessageBox.Show(MessageResourceId.FindTextNotFound, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Exit Sub
                End If
            End If

            FindNext()
            UpdateUserInterface()

            ' Nothing after FindNext means this click found the list already used up. The
            ' completion message therefore comes on the click after the last match is selected.
            If _matchIndexArray Is Nothing Then
                MyMessageBox.Show(MessageResourceId.FindSearchComplete, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _replaceDropDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _replaceDropDownButton.Click
        Try
            FormatReplaceDialog()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _replaceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _replaceButton.Click
        Try
            ' Replacing is refused with a beep unless the selection is still the found text, for
            ' example after the user moved it.
            If String.Compare(_textEditor.SelectedText, _findWhatComboBox.Text, Not _matchCaseCheckBox.Checked) <> 0 Then
                Beep()

                Exit Sub
            End If

            If _matchIndexArray Is Nothing Then
                Beep()

                Exit Sub
            End If

            UpdateComboList(_replaceWithComboBox.Text, _replaceWithComboBox, _replaceWithCollection_st)
            ReplaceText()
            ' After the edit the Find handler moves on to the next match. The list survived the
            ' edit because of the _replacingText guard.
            _findButton_Click(sender, e)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _replaceAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _replaceAllButton.Click

        Try

            ' The replacement joins the history even when nothing will be replaced.
            UpdateComboList(_replaceWithComboBox.Text, _replaceWithComboBox, _replaceWithCollection_st)

            ' With no active search, one is started and FindNext selects its first match. An
            ' active search instead requires the current selection to still be the found text.
            If _matchIndexArray Is Nothing Then
                PerformSearch(_findWhatComboBox.Text, _matchCaseCheckBox.Checked, _matchWholeWordCheckBox.Checked)
                UpdateComboList(_findWhatComboBox.Text, _findWhatComboBox, _findWhatCollection_st)
                FindNext()
            Else
                If String.Compare(_textEditor.SelectedText, _findWhatComboBox.Text, Not _matchCaseCheckBox.Checked) <> 0 Then
                    Beep()

                    Exit Sub
                End If
            End If

            ' Nothing here means the fresh search found no match, since FindNext set the empty
            ' list to Nothing.
            If _matchIndexArray Is Nothing Then
                UpdateUserInterface()
                MyMessageBox.Show(MessageResourceId.FindTextNotFound, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            Dim numberOfMatches As Integer = 0

            ' Each pass replaces the selected match and then selects the next. The loop ends when
            ' FindNext finds the list empty, after the matches before the caret have been reached
            ' too. The count includes the match selected before the loop.
            Do Until _matchIndexArray Is Nothing
                numberOfMatches += 1
                ReplaceText()
                FindNext()
            Loop

            UpdateUserInterface()

            MyMessageBox.Show(OneParameterMessageResourceId.FindReplaceAllReady, CObj(numberOfMatches), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            Close()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify OnActivated
    ' - If the selectionStart of the texeditor has changed, reset the search.
    '----------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)

        MyBase.OnActivated(e)

        ' A caret moved while the window was inactive makes the listed order stale, so the search
        ' is reset.
        If _lastEditorPosition <> _textEditor.SelectionStart Then
            ResetSearch()
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify OnDeactivate
    ' - Modify the code to set the _lastEditorPosition value.
    '----------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)

        ' The caret is stored as focus leaves, for the comparison in OnActivated.
        _lastEditorPosition = _textEditor.SelectionStart
        MyBase.OnDeactivate(e)

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify OnClosing
    ' - Set the _lastDialogBoxPosition_st.
    '----------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        MyBase.OnClosing(e)
        ' The final location is kept for the next window, whose positioning step clamps it again.
        _lastDialogBoxPosition_st = Location

        If Not e.Cancel Then
            ' Unless closing was cancelled, the editor events are detached so that the closed
            ' window stops reacting to the editor.
            RemoveHandler _textEditor.EnabledChanged, AddressOf _textEditor_EnabledChanged
            RemoveHandler _textEditor.TextChanged, AddressOf _textEditor_TextChanged
        End If

    End Sub

    Private Sub _textEditor_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _textEditor.EnabledChanged

        Try

            ' Disabling the editor closes the dialog, which also detaches the editor events.
            If Not _textEditor.Enabled Then
                Close()
            End If

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Modify Member variables
    ' - Register for ResetSearch when the text was changed.
    '----------------------------------------------------------------------------------------------------
    Private Sub _textEditor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _textEditor.TextChanged
        ' Any text edit outside ReplaceText moves positions unpredictably, so the search is reset.
        Try
            ResetSearch()
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

End Class
