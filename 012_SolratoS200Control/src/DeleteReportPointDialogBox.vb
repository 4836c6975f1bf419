Partial Friend Class DeleteReportPointDialogBox

#Region "Construction & Destruction"

    ' Constructors are not inherited in Visual Basic. The compiler always
    ' generates a public, parameterless constructor, which calls the
    ' parameterless constructor of the base class and nothing else.
    ' Therefore there is no need for a copy-constructor in this class.

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub 'New

#End Region ' Construction & Destruction

#Region "Public Methods"

    ''' <summary>
    ''' Displays a modal form dialog box for deleting a report point and asks whether 
    ''' the report point should also be deleted in all other curves.
    ''' Assumes that the report point does not belong to an active cycle.
    ''' The deletion is not done through a command, the audit trail is handled here.
    ''' </summary>
    ''' <param name="parent">
    '''   The parent <see cref="Form"/> of the modal dialog.
    ''' </param>
    ''' <param name="data">
    '''   The data belonging to the cycle.
    ''' </param>
    ''' <param name="reportPoint">
    '''   The report point item to be deleted.
    ''' </param>
    ''' <returns>
    '''   The <see cref="DialogResult"/> returned by the 
    '''   <see cref="CloseableBaseForm.ShowDialog(Form)"/> method.
    ''' </returns>
    Public Shared Function DoModal(ByVal parent As Form, ByVal data As Data.ControlDataManagement.DataManager, _
                                   ByVal reportPoint As Data.ControlDataManagement.ReportPointItem) As DialogResult
        Using form As New DeleteReportPointDialogBox

        form._headerLabel.Text = String.Format(form._headerLabel.Text, reportPoint.Name)
        form.StartPosition = FormStartPosition.CenterParent

        If form.ShowDialog(parent) = DialogResult.OK Then
            ' The box starts checked, so deleting in every curve is the default.
            If form._applyToAllCurvesCheckBox.Checked Then
                ' Selects every report point with this name in the cycle, including the one passed
                ' in.
                Dim dataSelection As Data.ControlDataManagement.DataSelection = New Data.ControlDataManagement.DataSelection(reportPoint.Curve.Window.Cycle.Name)

                dataSelection.AddReportPoint(reportPoint.Name)
                Try
                    ' Groups all the deletions into one audit trail entry, written by
                    ' EndAuditTrailBatchUpdate.
                    data.GetDataModifier.BeginAuditTrailBatchUpdate()
                    For Each curve As Data.ControlDataManagement.ReportPointItem In data.GetDataReader.GetReportPoints(dataSelection)
                        data.GetDataModifier.DeleteReportPoint(curve)
                    Next
                Finally
                    ' Runs in Finally so the batch is closed even when a deletion throws, and the
                    ' exception still propagates. The entry reads, for example, "Deleted report
                    ' point 'P1' in cycle 3", even if nothing matched.
                    data.GetDataModifier.EndAuditTrailBatchUpdate(String.Format("Deleted report point '{0}' in cycle {1}", reportPoint.Name, reportPoint.Curve.Window.Cycle.Name))
                End Try
            Else
                data.GetDataModifier.DeleteReportPoint(reportPoint)
            End If
        End If

        ' OK only from the OK button. Cancel, Escape or closing the window deletes nothing and
        ' returns Cancel.
        Return form.DialogResult
        End Using
    End Function 'DoModal

#End Region 'Public Methods

#Region "Private Methods"


#End Region 'Private Methods

#Region "Finding Aids"

#Region "Event Handlers"

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            MyShowHelpTopic(Me, HelpTopics.DeleteReportPoint)

        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region ' Event Handlers

#End Region ' Finding Aids

End Class 'DeleteReportPointDialogBox
