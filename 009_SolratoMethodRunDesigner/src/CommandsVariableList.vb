Imports Solrato.MethodRun.Model

#Region "CommandsVariableList class"

''' <summary>
''' This class represents a UserControl which is used for the creation of a dynamic method. This control is responsible 
''' for displying the list of command parameters and allows users to set a value as variable. 
''' </summary>
Public Class CommandsVariableList
    Inherits System.Windows.Forms.UserControl

#Region "Definitions"

    ''' <summary>
    ''' The delegate that will be used for VariableStatusChanged event.
    ''' </summary>
    Public Delegate Sub VariableStatusChangedEventHandler()

#End Region 'Definitions

#Region "Private data members"
    ''' <summary>
    ''' Raised only after FieldData.IsVariable has been updated from a user check change.
    ''' </summary>
    Public Event VariableStatusChanged As VariableStatusChangedEventHandler

    Private _uiUpdateInProgress As Boolean

#End Region 'Private data members

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region '/Constructor

#Region "Public methods"

    ''' <summary>Fills parameters listbox, and dynamic data listbox.
    ''' First clears the list boxes, and then adds names of all parameters of the specified command.
    ''' </summary>
    Private Sub PopulateListView(ByVal fieldList As ArrayList, Optional ByVal showUIPurposeTextAsVariableName As Boolean = False)
        ' Set before the list is filled so the ItemCheck handler ignores the programmatic checks
        ' below.
        _uiUpdateInProgress = True
        'First, clear the list box of properties and the list box of dynamic data
        _variablesListView.Items.Clear()

        Dim f As FieldData
        Dim item As ListViewItem

        For i As Integer = 0 To fieldList.Count - 1
            ' Every element must be a FieldData, or the cast throws. An empty list leaves the view
            ' empty.
            f = CType(fieldList(i), FieldData)

            If showUIPurposeTextAsVariableName = True Then
                item = _variablesListView.Items.Add(f.UiPurposeText)
            Else
                item = _variablesListView.Items.Add(f.UiText)
            End If

            ' The ItemCheck handler reads the FieldData back from Tag by item index, so every item
            ' needs one.
            item.Tag = f
            item.Checked = f.IsVariable

            ' The grey shading marks items the ItemCheck handler never lets the user uncheck.
            If f.DynamicDataDescriptor.Varies = DynamicDataVaries.AlwaysVaries Then
                item.BackColor = Drawing.Color.LightGray
            End If

        Next
        _uiUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Initialize Command Properties control. This will fill out the Command Properties ListView
    ''' <paramref name="fieldList">An array list of FieldData that is displayed in Properties list</paramref>
    ''' </summary>
    Public Sub Initialize(ByVal fieldList As ArrayList)
        PopulateListView(fieldList, False)
    End Sub

    ''' <summary>
    ''' Initialize Command Properties control. This will fill out the Command Properties ListView
    ''' <paramref name="fieldList">An array list of FieldData that is displayed in Properties list</paramref>
    '''<paramref name="showUIPurposeTextAsVariableName">this sets the list items as uipurposetext if it is true else sets it as uitext</paramref>
    ''' </summary>
    Public Sub Initialize(ByVal fieldList As ArrayList, ByVal showUIPurposeTextAsVariableName As Boolean)
        PopulateListView(fieldList, showUIPurposeTextAsVariableName)
    End Sub

#End Region 'Public methods

#Region "Private event handlers"

    Private Sub _variablesListView_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles _variablesListView.ItemCheck
        Try
            ' ItemCheck also fires when PopulateListView sets item.Checked, so this guard keeps
            ' loading from writing back to FieldData or raising VariableStatusChanged once per
            ' item.
            If _uiUpdateInProgress = True Then Return
            Dim f As FieldData = CType(_variablesListView.Items(e.Index).Tag, FieldData)
            'Save the state of the variable (set as variable or not).
            If f.DynamicDataDescriptor.Varies = DynamicDataVaries.AlwaysVaries Then
                ' ItemCheck fires before the state changes, so overriding NewValue keeps items
                ' that always vary checked whatever the user clicks.
                e.NewValue = CheckState.Checked
            End If
            If e.NewValue = CheckState.Checked Then
                f.IsVariable = True
            Else
                f.IsVariable = False
            End If
            ' Raised even when a forced check leaves the value unchanged. Handlers get no
            ' arguments and must read the FieldData themselves.
            RaiseEvent VariableStatusChanged()
        Catch ex As Exception
            ' Errors are shown in a dialog owned by the parent form instead of being passed up
            ' through the ListView event.
            Solrato.ExceptionManagement.ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region 'Private event handlers


End Class

#End Region '/CommandsVariableList

#Region "AvailableCommands Node Class"
<Serializable()> _
Public Class AvailableCommandsTreeNode
	Inherits System.Windows.Forms.TreeNode


	' The ValueAttribute for the node.
    Private _commandItem As Model.AvailableCommandInformation
    Friend ReadOnly Property commandItem() As Model.AvailableCommandInformation
        Get
            Return Me._commandItem
        End Get
    End Property
    Friend Sub New(ByVal commandItemInformation As Model.AvailableCommandInformation)
        Me._commandItem = commandItemInformation
        Me.Text = commandItem.CommandName
    End Sub


End Class

#End Region '/AvailableCommands Node Class

#Region "SelectedCommands Node Class"
<Serializable()> _
Public Class SelectedCommandsTreeNode

    Inherits System.Windows.Forms.TreeNode

    ' The ValueAttribute for the node.
    Private _commandInformation As Model.CommandInformation

    Friend ReadOnly Property commandInformation() As Model.CommandInformation
        Get
            Return Me._commandInformation
        End Get
    End Property
    Friend Sub New(ByVal commandInformationItem As Model.CommandInformation)
        Me._commandInformation = commandInformationItem
        Me.Text = commandInformationItem.GuiName
    End Sub

End Class
#End Region '/SelectedCommands Node Class
