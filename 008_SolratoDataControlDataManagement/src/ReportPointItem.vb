Imports Solrato.Data.DataManagementBase

''' <summary>
''' ReportPointItem class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class ReportPointItem
    Inherits ReportPointItemBase
    Implements ICloneable

#Region " Public Method Area "

    ''' <summary>
    ''' Gets the curve the report point is placed on.
    ''' </summary>
    Public Shadows ReadOnly Property Curve() As CurveItem
        Get
            ' CType fails with InvalidCastException if the base curve is not a CurveItem.
            Return CType(MyBase.Curve, CurveItem)
        End Get
    End Property

#End Region

#Region " Friend Method Area "

''' <summary>
''' Constructor for the report point
''' </summary>
Friend Sub New()
MyBase.New()
End Sub

''' <summary>
''' Constructor for the report point
''' </summary>
''' <param name="name">Name of the point</param>
''' <param name="time">Time in seconds from start</param>
''' <param name="window">Time in seconds to average </param>
''' <param name="baseline">The report point is used as baseline or not</param>
''' <param name="curve">The curve to which the point belongs</param>
    Friend Sub New(ByVal name As String, _
    ByVal time As Double, _
    ByVal window As Double, _
    ByVal baseline As Boolean, _
    ByVal curve As CurveItem)
        MyBase.New(name, time, window, baseline, curve)
    End Sub

    ''' <summary>
    ''' Sets the read only values of the report point by calling Control.
    ''' </summary>
    ''' <param name="resultBlockHandle">Block handle.</param>
    ''' <param name="curveIndex">Curve index.</param>
    ''' <param name="reportPointIndex">Report point index.</param>
    ''' <param name="curve">The curve being read.</param>
    Friend Function OpenResultFile(ByVal resultBlockHandle As Integer, _
        ByVal curveIndex As Integer, _
        ByVal reportPointIndex As Integer, _
        ByVal curve As CurveItem) As Integer

        ' The curve is set before the native call, so it stays set even when the load fails.
        _curve = curve
        ' This is a 1024-character name buffer that the native call fills.
        _name = Space(1024)
        Dim PointType As Integer
        Dim info As Integer = dRFLoadRPoint(resultBlockHandle, curveIndex, reportPointIndex, _time, _window, PointType, _name, Len(_name))
        _name = Solrato.Data.DataManagementBase.Util.Convert2BasicString(_name)
        ' Any nonzero point type marks the point as a baseline.
        _isBaseline = (PointType <> 0)

        ' Any non-negative result counts as success and becomes 0, while negative codes pass
        ' through unchanged. For example, 3 returns 0 and -5 returns -5. The name and the
        ' baseline flag are assigned even when the result is negative.
        Return CType(IIf(info >= 0, 0, info), Integer)
    End Function

    ''' <summary>
    ''' Calculates a report point by averaging the data selected by the window.
    ''' </summary>
    ''' <param name="isBaselineDefined">Indicates if the subtraction of a baseline is wanted.</param>
    ''' <param name="baselineAbsoluteRepsonse">Baseline to be subtracted if wanted.</param>
    ''' <returns>Indicates if the calculation was successful or not.</returns>
    Friend Shadows Function CalculateReportPoint(ByVal isBaselineDefined As Boolean, ByVal baselineAbsoluteRepsonse As Double) As Boolean
        Return MyBase.CalculateReportPoint(isBaselineDefined, baselineAbsoluteRepsonse)
    End Function

    ''' <summary>
    ''' Updates the curve of this report point.
    ''' </summary>
    ''' <param name="newCurve">The new curve.</param>
    Friend Sub SetCurve(ByVal newCurve As CurveItem)
        ' Only the reference changes here. Nothing is read or recalculated.
        Me._curve = newCurve
    End Sub

    ''' <summary>
    ''' Updates the name of this report point.
    ''' </summary>
    ''' <param name="newName">The new name.</param>
    Friend Shadows Sub SetName(ByVal newName As String)
        MyBase.SetName(newName)
    End Sub

    ''' <summary>
    ''' Updates the time of this report point.
    ''' </summary>
    ''' <param name="newTime">The new time.</param>
    Friend Shadows Sub SetTime(ByVal newTime As Double)
        MyBase.SetTime(newTime)
    End Sub

    ''' <summary>
    ''' Updates the window of this report point.
    ''' </summary>
    ''' <param name="newWindow">The new window.</param>
    Friend Shadows Sub SetWindow(ByVal newWindow As Double)
        MyBase.SetWindow(newWindow)
    End Sub

    ''' <summary>
    ''' Updates the baseline value of this report point.
    ''' </summary>
    ''' <param name="newBaselineValue">The new baseline value.</param>
    ''' <remarks>
    ''' Hides the base instance from derived classes outside Control (from other Framework assemblies).
    ''' </remarks>
    Friend Shadows Sub SetBaseline(ByVal newBaselineValue As Boolean)
        MyBase.SetBaseline(newBaselineValue)
    End Sub
#End Region

#Region " ICloneable Method Area "

    ''' <summary>
    ''' Clones this instance. Copy of the object.
    ''' </summary>
    ''' <returns>Copy of the object.</returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Fields are copied directly, not through the Set methods. The copy shares the same
        ' curve object with this point.
        Dim reportPointCopy As New ReportPointItem
        reportPointCopy._curve = Me._curve
        reportPointCopy._isBaseline = Me._isBaseline
        reportPointCopy._name = Me._name
        reportPointCopy._calculatedData = Me._calculatedData
        reportPointCopy._time = Me._time
        reportPointCopy._window = Me._window
        Return reportPointCopy
    End Function

#End Region

End Class
