' Declares a lookup that returns the curve data set for a curve item.
Option Explicit On 
Option Strict On

Namespace RunData
    Friend Interface ICurveDataStorer
        Function GetCurveItemDataSet(ByVal curve As Solrato.Data.ControlDataManagement.CurveItem) As ICurveDataSet
    End Interface

End Namespace
