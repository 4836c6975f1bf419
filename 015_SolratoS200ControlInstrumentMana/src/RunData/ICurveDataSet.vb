Option Explicit On
Option Strict On

Namespace RunData
    ''' <summary>
    ''' The data set of a curve item, as an ICurveDataStorer returns it.
    ''' </summary>
    Friend Interface ICurveDataSet
    End Interface

End Namespace
