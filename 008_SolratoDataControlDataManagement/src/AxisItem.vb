#Region "LIBRARIES"

Imports Solrato.XmlManagement
Imports Solrato.Data.DataManagementBase


#End Region

    ' <summary>Class that holds information about axis</summary>
Public Class AxisItem : Inherits AxisItemBase

#Region "constructor"

    ' <summary> Constructor of AxisItem </summary>
    Public Sub New(ByVal window As WindowItem, ByVal axisId As ChartAxisId)
        MyBase.New(window, axisId)
    End Sub

#End Region

#Region "Properties"

    ' <summary> Set label on axis that displays unit</summary>
    ' <remarks>
    '   Label on axis is x or y value unit.
    ' </remarks>
    Friend Sub SetLabel(ByVal label As String)
        MyBase.SetLabel(label)
    End Sub

    ' <summary> Set Scale on axis </summary>
    ' <remarks>
    '   Set min and max scale of the axis ( the range of y or x data).
    ' </remarks>
    Friend Sub SetScale(ByVal min As Double, ByVal max As Double)
        MyBase.SetScale(min, max)
    End Sub

    ' <summary> Set Tick Size . ( time span between two ticks) </summary>
    ' <remarks>
    '   Tick Size is measured with unit of time.
    ' </remarks>
    Friend Sub SetTickSize(ByVal tickSize As Double)
        MyBase.SetTickSize(tickSize)
    End Sub
#End Region

#Region "LoadLabel from Result File"
    ' <summary> Get axis label, tick size and scale from ResultFile </summary>
    ' <param name="resultBlockHandle">Handle of opened container, should be valid.</param>
    ' <param name="runIndex">Run index in the result block. </param>
    Friend Sub LoadFromResultFile(ByVal resultBlockHandle As Integer, ByVal runIndex As Integer)
        Dim iRet As Integer
        ' Buffer of 33 null characters. The label read back is cut at the first null and trimmed.
        Dim label As String = New String(Chr(0), 33)
        Dim max As Double
        Dim min As Double
        Dim tickSize As Double

        iRet = dRFGetRunAxis(resultBlockHandle, runIndex, CInt(_axisId), label, label.Length, min, max, tickSize)
        If iRet = 0 Then

            _label = Trim(label.Substring(0, label.IndexOf(Chr(0))))
            ' -1 marks a value the file does not define. The axis then keeps its current tick
            ' size.
            If tickSize <> -1 Then
                SetTickSize(tickSize)
            End If

            ' The scale is applied only when both ends are defined. A single -1 leaves the whole
            ' scale unchanged.
            If min <> -1 AndAlso max <> -1 Then
                SetScale(min, max)
            End If
        Else
            ' On a failed read the label is cleared, and tick size and scale are marked undefined
            ' rather than keeping earlier values.
            MyBase._label = ""
            MyBase._isTickSizeDefined = False
            MyBase._isMethodScaleDefined = False
        End If
    End Sub
#End Region

End Class
