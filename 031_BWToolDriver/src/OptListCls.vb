' Loads a numbered list of options from one ini section, keeps a 1-based current selection, and
' saves that selection to a property bag named after the section. Init must run first, because it
' sets the section name that BagIO uses as the bag key and fills the collection that Item,
' SelectedItem, FillLb and the enumerator read. The selection stays 1-based to match the
' Collection, and FillLb turns it into a 0-based list box index.
Option Strict On
Option Explicit On
Imports Solrato.S200.Control.ApplicationManagement

Friend Class OptListCls : Implements IEnumerable
   Public col_lc As New Collection
   Public lSelected As Integer

   Private szSectName_lc As String = ""

   ''' <summary>
   ''' Reads OptionCount, then loads Option1 to OptionN from sub-sections named "section:OptionN".
   ''' At most one option may come back flagged as selected: none defaults to the first, and a
   ''' second one throws. A count of zero or less also throws, and every exception is shown here and
   ''' turns into a False result.
   ''' </summary>
   Public Function Init(ByVal szSectionName As String) As Boolean
      Dim lPreviousSelection As Integer
      Dim i As Integer
      Dim bIsSelected As Boolean
      Dim opt As OptCls

      Try

         szSectName_lc = szSectionName
         lSelected = 0


         lPreviousSelection = wizardDefinition_gb.IniFile.GetInteger(szSectName_lc, "OptionCount", 0)
         If lPreviousSelection > 0 Then
            For i = 1 To lPreviousSelection
               bIsSelected = False
               opt = New OptCls
               If opt.Init(szSectName_lc & ":Option" & CStr(i), bIsSelected) = False Then
                  Return False
               End If
               If bIsSelected Then
                  If lSelected = 0 Then
                     lSelected = i
                  Else
                     Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolIllegalDefaultForOption)
                  End If
               End If
               col_lc.Add(opt)
            Next i
            If lSelected = 0 Then
               lSelected = 1
            End If
         Else
            Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolUndefinedOptionList)
         End If
         Return True

      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(ex)
         Return False
      End Try
   End Function

   Public Function BagIO(ByVal direction As BagIODirection) As Boolean
      Try
         ' The bag key includes the section name, so each option list keeps its own saved
         ' selection.
         BagIO = wizardService_gb.PropertyBags.ContainsBag("Option list Class Bag: " & szSectName_lc)

         Dim bag As XmlBag = wizardService_gb.PropertyBags.GetOrCreateXmlBag("Option list Class Bag: " & szSectName_lc)

         If direction = BagIODirection.FromBag Then
            ' A new bag has no "Selected" entry, so the selection set by Init is kept.
            lSelected = bag.GetInteger("Selected", lSelected)
         Else
            bag.SetInteger("Selected", lSelected)
         End If
         BagIO = True
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(ex)
      End Try
   End Function

   Public Sub FillLb(ByVal lb As ListBox)
      Dim opt As OptCls
      Try
         lb.Items.Clear()
         For Each opt In col_lc
            lb.Items.Add(opt.szTitle)
         Next opt
         ' Converts the 1-based selection to the list box's 0-based index; for example, lSelected
         ' 3 selects row 2.
         lb.SelectedIndex = Me.lSelected - 1
      Catch ex As Exception
         ControlSoftware.ShowExceptionMessage(ex)
      End Try
   End Sub

   Public Sub LbChange(ByVal lIndex As Integer)
      lSelected = lIndex
   End Sub

   Public Function SelectedItem() As OptCls
      SelectedItem = Item(lSelected)
   End Function

   Public Function Item(ByVal Index As Integer) As OptCls
      Item = CType(col_lc.Item(Index), OptCls)
   End Function

   Public Function Count() As Integer
      Count = col_lc.Count
   End Function

   Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return col_lc.GetEnumerator
   End Function
End Class
