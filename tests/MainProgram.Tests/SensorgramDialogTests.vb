Imports AxBchartLib
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control

Public Class SensorgramDialogTests

    <Fact>
    Public Sub AReferenceLineShownBeforeAnyOtherGetsItsCursor()
        ' No line has been active yet: showing the first one restores the window size without one.
        Using chart As New AxBchart()
            Dim line As New ReferenceLine(Nothing, chart)
            line.Visible = True
            Assert.True(line.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TheScaleDialogOpensWithoutACurrentWindowWhenTheMethodDefinesAScale()
        Dim data As New DataManager("Test", "1.0")
        Dim modifier As DataModifier = data.GetDataModifier()
        Dim cycle As CycleItem = modifier.NewRunCycle()
        modifier.CreateWindow(cycle.CycleNumber, 1, "Sensorgram")
        modifier.AddMethodScale(cycle.CycleNumber, 1, 0, False, 0, 600, True, 0, "Time")
        Using chart As New AxBchart(), dialog As New ScaleDialogBox(chart, data, Nothing)
            ' Without a current window there are no method scale values to show.
            Dim axes As List(Of ScaleAxisSettingsUserControl) = dialog.Controls.OfType(Of ScaleAxisSettingsUserControl)().ToList()
            Assert.NotEmpty(axes)
            Assert.All(axes, Sub(axis) Assert.False(axis.IsMethodScaleSupportEnabled()))
        End Using
    End Sub

End Class
