' A Windows Forms user control that shows user-defined columns in one list and predefined columns,
' with check boxes, in another, and turns the user's actions into NewColumn, AddColumn and
' RemoveColumn events rather than changing any column data itself. The host fills both lists
' through UpdateListView and one of the UpdatePredefinedColumns overloads, and the lists change
' only when those methods are called again. New columns come from a dialog that calls back into
' AddUserDefinedColumn. A flag raised during repopulation keeps ItemCheck quiet while check states
' are set in code, and an always-varies list, once supplied, switches the check handler to a mode
' that only pins listed items as checked.
Imports Solrato.MethodRun.Util

Public Class UserDefinedColumnsControl
    Inherits System.Windows.Forms.UserControl

#Region "class Enum definitions"

    ''' <summary>
    ''' Data type passed with NewColumn, stored as 0 for text and 1 for numeric.
    ''' </summary>
    Public Enum dataTypeValue
        dataValueText = 0
        dataValueNumeric = 1
    End Enum

#End Region

    ''' <summary>
    ''' True only while UpdatePredefinedColumns rebuilds the predefined list, because setting
    ''' Checked in code raises ItemCheck and would otherwise fire AddColumn or RemoveColumn for
    ''' every restored item.
    ''' </summary>
    Private _uiUpdateInProgress As Boolean
    ''' <summary>
    ''' Nothing until the five-argument overload runs; the four-argument overload leaves it as it
    ''' was, so after one five-argument call the check handler stops raising AddColumn and
    ''' RemoveColumn.
    ''' </summary>
    Private _alwaysVariesList As KeyValueList
    ''' <summary>
    ''' Chooses whether the always-varies lookup uses an item's Tag (the column key) or its display
    ''' text (the column value).
    ''' </summary>
    Private _compareByKey As Boolean

    ' ******************************************************************
    ' declare the handle method delegates 
    ' ******************************************************************
    Delegate Sub AddUserDefinedColumnDelegate(ByVal columnName As String, ByVal columnDataType As dataTypeValue)


#Region " Event delegates "
    ' ******************************************************************
    ' declare the event delegates
    ' ******************************************************************
    Public Delegate Sub RemoveColumnEventHandler(ByVal columnName As String)
    ''' <summary>
    ''' Receives a display text: the key of a user-defined row, or the value of an unchecked
    ''' predefined row.
    ''' </summary>
    Public Event RemoveColumn As RemoveColumnEventHandler

    Public Delegate Sub AddColumnEventHandler(ByVal predefinedColumnName As String)
    ''' <summary>
    ''' Receives the Tag of the checked predefined row, which is the column key.
    ''' </summary>
    Public Event AddColumn As AddColumnEventHandler

    Public Delegate Sub NewColumnEventHandler(ByVal columnName As String, ByVal dataValueType As UserDefinedColumnsControl.dataTypeValue)
    Public Event NewColumn As NewColumnEventHandler

#End Region

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' The remove button starts disabled because nothing is selected yet.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        _removeUserDefinedColumnButton.Enabled = False

    End Sub

#End Region

    ''' <summary>
    ''' Visibility and enabled state are always set together; the getter reads Visible only.
    ''' </summary>
    Public Property ShowPredefined() As Boolean
        Get
            Return Panel1.Visible
        End Get

        Set(ByVal Value As Boolean)
            If Not Value Then
                Panel1.Visible = False
                Panel1.Enabled = False
            Else
                Panel1.Visible = True
                Panel1.Enabled = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Scrolling is switched off along with the list, so a disabled list cannot be scrolled either.
    ''' </summary>
    Public Property PredefinedVariabesEnabled() As Boolean
        Get
            Return _predefinedListView.Enabled
        End Get
        Set(ByVal value As Boolean)
            _predefinedListView.Enabled = value
            _predefinedListView.Scrollable = value
        End Set
    End Property

    ''' <summary>
    ''' The list is cleared first so Items.Item(index) refers to the row just added; each key
    ''' becomes the row text and its value the second column.
    ''' </summary>
    Public Sub UpdateListView(ByVal columns As KeyValueList)

        Dim index As Integer
        _userDefinedColumnsListView.Items.Clear()
        For index = 0 To columns.Count - 1
            _userDefinedColumnsListView.Items.Add(CType(columns.Item(index).Key, String))
            _userDefinedColumnsListView.Items.Item(index).SubItems.Add(CType(columns.Item(index).Value, String))
        Next

    End Sub

    ''' <summary>
    ''' Each row shows the column value, a type looked up in valueTypesList by the column key, and
    ''' keeps the key in Tag. With compareByKey False, an entry with key "A1" and value "Flow" is
    ''' checked only if usedPredefinedColumns contains "Flow"; with it True, only if it contains
    ''' "A1".
    ''' </summary>
    Public Sub UpdatePredefinedColumns(ByVal predefinedColumns As KeyValueList, ByVal valueTypesList As KeyValueList, ByVal usedPredefinedColumns As KeyValueList, Optional ByVal compareByKey As Boolean = False)
        Dim index As Integer
        ' Raised before Clear and the check assignments so ItemCheck ignores every change made
        ' here.
        _uiUpdateInProgress = True
        _predefinedListView.Items.Clear()
        _compareByKey = compareByKey
        For index = 0 To predefinedColumns.Count - 1
            Dim listViewItem As ListViewItem
            listViewItem = _predefinedListView.Items.Add(CType(predefinedColumns.Item(index).Value, String))
            listViewItem.SubItems.Add(CType(valueTypesList.ItemValue(CType(predefinedColumns.Item(index).Key, String)), String))
            listViewItem.Tag = CType(predefinedColumns.Item(index).Key, String)
            If compareByKey Then
                If usedPredefinedColumns.Contains(CType(predefinedColumns.Item(index).Key, String)) Then
                    listViewItem.Checked = True
                Else
                    listViewItem.Checked = False
                End If
            Else
                If usedPredefinedColumns.Contains(CType(predefinedColumns.Item(index).Value, String)) Then
                    listViewItem.Checked = True
                Else
                    listViewItem.Checked = False
                End If
            End If
        Next
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Same population as the other overload, but also stores the always-varies list, which changes
    ''' how ItemCheck behaves from then on.
    ''' </summary>
    Public Sub UpdatePredefinedColumns(ByVal predefinedColumns As KeyValueList, ByVal valueTypesList As KeyValueList, ByVal usedPredefinedColumns As KeyValueList, ByVal alwaysVariesColumns As KeyValueList, Optional ByVal compareByKey As Boolean = False)
        Dim index As Integer
        _uiUpdateInProgress = True
        _predefinedListView.Items.Clear()
        _alwaysVariesList = alwaysVariesColumns
        _compareByKey = compareByKey
        For index = 0 To predefinedColumns.Count - 1
            Dim listViewItem As ListViewItem
            listViewItem = _predefinedListView.Items.Add(CType(predefinedColumns.Item(index).Value, String))
            listViewItem.SubItems.Add(CType(valueTypesList.ItemValue(CType(predefinedColumns.Item(index).Key, String)), String))
            listViewItem.Tag = CType(predefinedColumns.Item(index).Key, String)
            If compareByKey Then
                If usedPredefinedColumns.Contains(CType(predefinedColumns.Item(index).Key, String)) Then
                    listViewItem.Checked = True
                Else
                    listViewItem.Checked = False
                End If
            Else
                If usedPredefinedColumns.Contains(CType(predefinedColumns.Item(index).Value, String)) Then
                    listViewItem.Checked = True
                Else
                    listViewItem.Checked = False
                End If
            End If
        Next
        _uiUpdateInProgress = False
    End Sub


    ''' <summary>
    ''' Handed to the dialog as its callback, so a column created there reaches the host through
    ''' NewColumn.
    ''' </summary>
    Public Sub AddUserDefinedColumn(ByVal columnName As String, ByVal columnDataType As UserDefinedColumnsControl.dataTypeValue)
        RaiseEvent NewColumn(columnName, columnDataType)
    End Sub


    Private Sub _newUserDefinedColumnButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _newUserDefinedColumnButton.Click
        ' Dispose in Finally runs whether the dialog closes normally or throws.
        Dim userDefinedColumnDialog As New UserDefinedColumn(AddressOf Me.AddUserDefinedColumn)
        Try

            userDefinedColumnDialog.ShowDialog(ParentForm)

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        Finally
            userDefinedColumnDialog.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The selected texts are copied before any event is raised, because a handler that removes
    ''' rows would change SelectedItems while it is being walked.
    ''' </summary>
    Private Sub _removeUserDefinedColumnButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _removeUserDefinedColumnButton.Click
        Dim index As Integer
        Dim textItems As New ArrayList

        Try

            For index = 0 To _userDefinedColumnsListView.SelectedItems.Count - 1
                textItems.Add(_userDefinedColumnsListView.SelectedItems.Item(index).Text)
            Next

            For index = 0 To textItems.Count - 1
                RaiseEvent RemoveColumn(CType(textItems(index), String))
            Next

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        End Try

    End Sub

    ''' <summary>
    ''' Without an always-varies list, checking raises AddColumn with the key and unchecking raises
    ''' RemoveColumn with the text. With the list, no events are raised: a listed item is forced
    ''' back to Checked so it cannot be cleared, and other items change freely.
    ''' </summary>
    Private Sub _predefinedListView_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles _predefinedListView.ItemCheck
        Dim objKey As String
        Try

            If Not _uiUpdateInProgress Then
                If _alwaysVariesList Is Nothing Then
                    If e.NewValue = CheckState.Checked Then
                        objKey = _predefinedListView.Items.Item(e.Index).Tag.ToString()
                        RaiseEvent AddColumn(objKey)
                    Else
                        objKey = _predefinedListView.Items.Item(e.Index).Text
                        RaiseEvent RemoveColumn(objKey)
                    End If
                Else
                    If _compareByKey Then
                        objKey = _predefinedListView.Items.Item(e.Index).Tag.ToString()
                        If _alwaysVariesList.Contains(objKey) Then
                            e.NewValue = CheckState.Checked
                        End If
                    Else
                        objKey = _predefinedListView.Items.Item(e.Index).Text
                        If _alwaysVariesList.Contains(objKey) Then
                            e.NewValue = CheckState.Checked
                        End If
                    End If

                End If

            End If

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        End Try

    End Sub

    Private Sub _userDefinedColumnsListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _userDefinedColumnsListView.SelectedIndexChanged
        Try

            ' Enabled on any selection change, including one that leaves nothing selected.
            _removeUserDefinedColumnButton.Enabled = True

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        End Try

    End Sub
    ''' <summary>
    ''' Leaving the user-defined panel drops the selection and disables removal, so the button never
    ''' acts on a selection the user no longer sees.
    ''' </summary>
    Private Sub Panel2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.Leave
        Try

            _userDefinedColumnsListView.SelectedItems.Clear()
            _removeUserDefinedColumnButton.Enabled = False

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        End Try

    End Sub

    Private Sub UserDefinedColumnsControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try

            Me.SuspendLayout()

            ' Integer conversion rounds half to even: a Height of 301 gives 150.5, so each panel
            ' gets 150.
            Panel1.Height = CType((Me.Height / 2), Integer)
            Panel2.Height = CType((Me.Height / 2), Integer)

            ' Panel2 is stacked directly below Panel1, using the height just set.
            Panel2.Top = Panel1.Top + Panel1.Height

            Me.ResumeLayout(True)

        Catch exception As System.Exception
            ExceptionManagement.ExceptionManager.Instance.ShowDialog(ParentForm, exception)
        End Try

    End Sub


End Class
