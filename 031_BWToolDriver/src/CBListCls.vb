Option Strict Off
Option Explicit On
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' One entry of a checkbox list dialog, read from section "&lt;list section&gt;:CheckBox&lt;i&gt;": Title,
''' HelpText, ExpName (the experiment built when checked) and Default (checked at start).
''' </summary>
Friend Class CBCls
    Public szTitle As String = ""
    Public szHelpText As String = ""
    Public szValue As String = ""
    Public bChecked As Boolean
End Class

''' <summary>
''' The entries of a checkbox list dialog; CheckBoxCount in the list section gives their number.
''' Items are numbered from 1.
''' </summary>
Friend Class CBListCls : Implements IEnumerable
    Private col_lc As New Collection
    Private szSectName_lc As String = ""

    Public Function Init(ByVal szSectionName As String) As Boolean
        Try
            szSectName_lc = szSectionName
            Dim Ini As Solrato.IO.IniFile = wizardDefinition_gb.IniFile
            Dim lCount As Integer = Ini.GetInteger(szSectName_lc, KEY_NO_COMBOS, 0)
            If lCount <= 0 Then Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolUndefinedComboBoxList)
            For i As Integer = 1 To lCount
                Dim szSect As String = szSectName_lc & SECT_CB & CStr(i)
                Dim cb As New CBCls
                cb.szTitle = Ini.GetString(szSect, KEY_TITLE, "")
                cb.szHelpText = Ini.GetString(szSect, KEY_HELP_TEXT, "")
                cb.szValue = Ini.GetString(szSect, KEY_EXP, "")
                cb.bChecked = Ini.GetBoolean(szSect, KEY_DEFAULT, False)
                If cb.szTitle = "" Then Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolMissingComboBoxData)
                col_lc.Add(cb)
            Next
            Return True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The checks are kept in the template bag "Checkbox list Class Bag: &lt;section&gt;" as Checked1..n.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean
        Try
            Dim bag As XmlBag = wizardService_gb.PropertyBags.GetOrCreateXmlBag("Checkbox list Class Bag: " & szSectName_lc)
            For i As Integer = 1 To col_lc.Count
                If direction = BagIODirection.FromBag Then
                    Item(i).bChecked = bag.GetBoolean("Checked" & i, Item(i).bChecked)
                Else
                    bag.SetBoolean("Checked" & i, Item(i).bChecked)
                End If
            Next
            BagIO = True
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Sub FillLb(ByVal lb As CheckedListBox)
        lb.Items.Clear()
        For Each cb As CBCls In col_lc
            lb.Items.Add(cb.szTitle, cb.bChecked)
        Next
    End Sub

    Public Function CheckCount() As Integer
        For Each cb As CBCls In col_lc
            If cb.bChecked Then CheckCount += 1
        Next
    End Function

    Public Sub LbSetCheck(ByVal lIndex As Integer, ByVal bChecked As Boolean)
        Item(lIndex).bChecked = bChecked
    End Sub

    Public Function Item(ByVal Index As Integer) As CBCls
        Item = CType(col_lc.Item(Index), CBCls)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return col_lc.GetEnumerator
    End Function
End Class
