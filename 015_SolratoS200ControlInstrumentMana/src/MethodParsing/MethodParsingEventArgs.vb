' Carries the current cycle number as event data for method parsing; the value is set at
' construction and only read afterwards.
Namespace MethodParsing

    Public Class MethodParsingEventArgs
        Inherits EventArgs

        Private _currentCycleNumber As Integer
        Public Sub New(ByVal currentCycle As Integer)
            _currentCycleNumber = currentCycle
        End Sub
        Public ReadOnly Property CurrentCycleNumber() As Integer
            Get
                Return _currentCycleNumber
            End Get
        End Property
    End Class

End Namespace
