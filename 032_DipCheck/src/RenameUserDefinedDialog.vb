' Lets the user rename the three user-defined row selections. The constructor copies the name of
' Items(i) into text box i. OK trims the names, rejects duplicates, and only then writes them back
' into the same selections object. Cancel leaves the names unchanged.
Option Explicit On 
Option Strict On

Imports System
Imports System.Windows.Forms

Public Class RenameUserDefinedDialog
    Inherits System.Windows.Forms.Form

    <CLSCompliant(False)> _
    Public Sub New(ByVal selections As UserDefinedRowSelections)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me._userDefinedRowSelections = selections
        ' Array position matches the item index, so the loop assumes Items holds at least three
        ' entries.
        Me._nameBoxes = New System.Windows.Forms.TextBox() {Me._name1TextBox, Me._name2TextBox, Me._name3TextBox}
        Dim i As Integer
        For i = 0 To Me._nameBoxes.Length - 1
            Me._nameBoxes(i).Text = Me._userDefinedRowSelections.Items(i).Name
        Next i
    End Sub

    Private _userDefinedRowSelections As UserDefinedRowSelections
    Private _nameBoxes As System.Windows.Forms.TextBox()

    Private Sub _okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _okButton.Click
        Dim i As Integer
        For i = 0 To Me._nameBoxes.Length - 1
            ' The trimmed text is written back into the boxes, so "A " and "A" count as
            ' duplicates, and the trimmed text stays visible even if validation fails.
            Me._nameBoxes(i).Text = Me._nameBoxes(i).Text.Trim()
        Next i
        'validate unique
        Dim uniqueOK As Boolean = True
        For i = 0 To Me._nameBoxes.Length - 1
            Dim theString As String = Me._nameBoxes(i).Text
            Dim k As Integer = 0
            Dim j As Integer
            ' Each name is compared with all three boxes, itself included, so k is at least 1. For
            ' names "A", "B", "A", k reaches 2 for box 0. Two blank boxes also count as
            ' duplicates.
            For j = 0 To Me._nameBoxes.Length - 1
                If theString = Me._nameBoxes(j).Text Then
                    k += 1
                End If
            Next j
            If k > 1 Then
                uniqueOK = False
            End If
        Next i
        If Not uniqueOK Then
            MessageBox.Show("The names must be unique.", Me.Text, _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Names are assigned only after the uniqueness check passes.
        For i = 0 To Me._nameBoxes.Length - 1
            Me._userDefinedRowSelections.Items(i).Name = Me._nameBoxes(i).Text
        Next i
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles _cancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
