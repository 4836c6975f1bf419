Option Strict Off
Option Explicit On

Namespace MethodParsing
    ''' <summary>
    ''' An item of the parsed run: a cycle or a method command, with its time and consumption.
    ''' </summary>
    Friend MustInherit Class RunItem

        Public MustOverride ReadOnly Property PaletteId() As Integer

        Public MustOverride ReadOnly Property ItemString() As String

        Public MustOverride Sub CalculateTimeBuffer(ByRef buffer As Integer, ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)

        ''' <summary>Consumption per buffer; items that count one buffer only leave the arguments as they are.</summary>
        Public Overridable Sub CalculateTimeBuffer(ByRef buffer As Dictionary(Of String, Integer), ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
        End Sub

    End Class
End Namespace
