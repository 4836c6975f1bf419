' Shows one shared popup window that lists the visible events of a single cycle, with each row
' tagged by its time so that selecting a row moves the active reference line to that time. Popup
' creates this one instance, fills it from the data manager, sizes it, places it to the left of
' the given point and records the calling form as owner. UpdateEventLog and AddEvent act only for
' that owner form. ClosePopup, or the window closing by itself, clears both shared fields.
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.SharedModules

Public Class EventLogForm
	Inherits System.Windows.Forms.Form

   Public Shared Function Popup(ByVal parentForm As System.Windows.Forms.Form, _
     ByVal location As System.Drawing.Point, ByVal data As DataManager, _
     ByVal cycle As CycleItem) As EventLogForm
     Try
       ' Only the first call builds and fills the window. Later calls just move the existing one
       ' and do not reload it for the cycle passed in.
       If _instance_st Is Nothing Then
         _instance_st = New EventLogForm

         _instance_st.DoUpdateEventLog(data, cycle)
         Dim sizeFromData As Size = _instance_st.GetPreferredFormSize

         ' Caps the height so the window fits below location.Y inside the working area, then
         ' raises it to at least a caption, a frame border and five text lines. If space is short,
         ' the minimum wins.
         sizeFromData.Height = System.Math.Min(sizeFromData.Height, _
           SystemInformation.WorkingArea.Height - location.Y)
         sizeFromData.Height = _
             System.Math.Max(sizeFromData.Height, _
                 CInt(SystemInformation.ToolWindowCaptionHeight + _
                 SystemInformation.FixedFrameBorderSize.Height + _
                     _instance_st.Font.GetHeight * 5.0F))
         _instance_st.Size = sizeFromData
         ' Shifting X left by the width puts the window's right edge at the requested point.
         location.X -= _instance_st.Width
         _instance_st.Location = location
         _instance_st.Owner = parentForm
         _owner_st = parentForm
         _instance_st.Show()
       Else
         location.X -= _instance_st.Width
         _instance_st.Location = location
       End If
       Return _instance_st
     Catch ex As Exception
       ExceptionDialogBox.ShowDialog(parentForm, ex)
     End Try
     ' Reached only after the exception has been shown to the user.
     Return Nothing
   End Function

   Public Shared Sub ClosePopup()
     If _instance_st IsNot Nothing Then
       _instance_st.Close()
       ' Close normally runs OnClosed, which clears _instance_st, so the closed event is raised
       ' here only if the field survived closing.
       If _instance_st IsNot Nothing Then
         _instance_st.OnClosed(New EventArgs)
       End If
       _owner_st = Nothing
       _instance_st = Nothing
     End If
   End Sub

   Public Event EventLogPopupClosed _
       (ByVal sender As Object, ByVal e As EventArgs)

   Public Shared Sub UpdateEventLog(ByVal requestedBy As Form, ByVal data As DataManager, ByVal cycle As CycleItem)
     ' Requests from any form other than the one that opened the popup are ignored.
     If _instance_st IsNot Nothing AndAlso requestedBy Is _owner_st Then
       _instance_st.DoUpdateEventLog(data, cycle)
     End If
   End Sub

   Public Shared Sub AddEvent(ByVal requestedBy As Form, ByVal cycleEvent As CycleEventItem)
     If _instance_st IsNot Nothing AndAlso requestedBy Is _owner_st Then
       _instance_st.DoAddEvent(cycleEvent)
     End If
   End Sub

   Public Shared Function IsVisible() As Boolean
     Return _instance_st IsNot Nothing
   End Function

   Public Shared Function Instance() As EventLogForm
     Return _instance_st
   End Function

#Region "Private work"

   Private Shared _instance_st As EventLogForm
   Private Shared _owner_st As Form

   Public Sub New()
     InitializeComponent()
   End Sub

   Private Sub DoUpdateEventLog(ByVal data As DataManager, ByVal cycle As CycleItem)
     Dim dataReader As DataReader = data.GetDataReader
     Dim selection As DataSelection = New DataSelection(cycle.Name)
     Dim events As System.Collections.ArrayList = dataReader.GetCycleEvents(selection)

     _eventLogListView.BeginUpdate()
     _eventLogListView.Items.Clear()

     With _eventLogListView.Items
       Dim logEvent As CycleEventItem
       For Each logEvent In events
         If CycleEventFormatter.IsEventVisible(logEvent.EventId) Then
           Dim eventLogItem As ListViewItem = .Add("")
           ' The raw Double time in Tag keeps rows ordered in DoAddEvent and drives the reference
           ' line on selection.
           eventLogItem.Tag = logEvent.Time
           eventLogItem.SubItems.Add(logEvent.Time.ToString("0.0"))
           eventLogItem.SubItems.Add(CycleEventFormatter.FormatEvent(logEvent.EventId, logEvent.Parameters))
         End If
       Next
     End With

     _eventLogListView.AllowColumnReorder = False
     For Each col As ColumnHeader In _eventLogListView.Columns
       ' A width of -2 sizes each column to fit both its header and its content.
       col.Width = -2
     Next
     _eventLogListView.Columns(0).Width = 0 'Set first (dummy) column width to 0

     _eventLogListView.EndUpdate()
   End Sub

   Private Sub DoAddEvent(ByVal cycleEvent As CycleEventItem)
     Dim i As Integer
     Dim eventLogItem As ListViewItem = Nothing

     If CycleEventFormatter.IsEventVisible(cycleEvent.EventId) Then

       With _eventLogListView.Items
         If .Count > 0 Then
           ' When the new event is not earlier than the last row, it is appended. Otherwise the
           ' loop scans backwards to the last row with a time less than or equal to the new one
           ' and inserts after it. With rows at 1.0, 2.0 and 3.0, a new event at 2.0 goes in at
           ' index 2.
           If DirectCast(.Item(.Count - 1).Tag, Double) <= cycleEvent.Time Then
             eventLogItem = .Add("")
           Else
             For i = .Count - 1 To 0 Step -1
               If CDbl(.Item(i).Tag) <= cycleEvent.Time Then
                 eventLogItem = .Insert(i + 1, "")
                 Exit For
               End If
             Next
             ' An event earlier than every row goes first.
             If eventLogItem Is Nothing Then eventLogItem = .Insert(0, "")
           End If
         Else
           eventLogItem = .Add("")
         End If
         eventLogItem.Tag = cycleEvent.Time
         eventLogItem.SubItems.Add(cycleEvent.Time.ToString("0.0"))
         eventLogItem.SubItems.Add( _
           CycleEventFormatter.FormatEvent(cycleEvent.EventId, cycleEvent.Parameters))

         eventLogItem.EnsureVisible()
         _eventLogListView.Columns(1).Width = -2

       End With
     End If

   End Sub

   Private Function GetPreferredFormSize() As Size

     Dim add As Integer = Height - ClientSize.Height 'Size of borders, title bar, etc

     Dim defaultSize As New Size(200, add)
     Dim itemRect As Rectangle

     If _eventLogListView.Items.Count > 0 Then
       itemRect = _eventLogListView.GetItemRect(0)
       ' Allows room for every row plus two more item heights. The width is one row plus two
       ' scrollbar widths and the 3D borders.
       defaultSize.Height += itemRect.Height * (_eventLogListView.Items.Count + 2)
       defaultSize.Width = itemRect.Width + SystemInformation.VerticalScrollBarWidth * 2 + _
           SystemInformation.Border3DSize.Width * 2
     Else
       ' With no rows, the list gets room for ten lines of text.
       defaultSize.Height += CInt(_eventLogListView.Font.GetHeight * 10.0F)
     End If

     GetPreferredFormSize = defaultSize

   End Function

   Private Sub _eventLogListView_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As EventArgs) Handles _eventLogListView.SelectedIndexChanged
     Try
       If _eventLogListView.SelectedItems.Count > 0 Then
         ReferenceLineForm.MoveActiveReferenceLineToX _
             (CDbl(_eventLogListView.SelectedItems.Item(0).Tag))
       End If
     Catch ex As Exception
       ExceptionDialogBox.ShowDialog(ex)
     End Try
   End Sub

   Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
     ' The guard lets the closed event fire once, whether the user closes the window or ClosePopup
     ' does.
     If _instance_st IsNot Nothing Then
       RaiseEvent EventLogPopupClosed(Me, New EventArgs())
       _instance_st = Nothing
       _owner_st = Nothing
     End If

     MyBase.OnClosed(e)
   End Sub

#End Region

End Class
