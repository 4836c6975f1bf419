' Builds a report-point command from a parsed method command. It adds a window length, read from a
' -W option on the command line or 5 when that option is absent, and a finish time derived from
' the execute time and the window.
Namespace MethodParsing
    Class ReportPointCommand
        Inherits MethodCommand
        Public Sub New(ByVal command As MethodCommand)
            MyBase.New(command.ExecuteTime, command.CommandLine)
            Dim strParser As StringParser 'To parse words in the command line
            Dim windowPos As Integer
            Dim windowText As String = ""


            windowPos = _commandLine.ToUpper.IndexOf("-W")
            ' A -W at the very start of the line is ignored. The option is found in any case.
            If windowPos > 0 Then
                strParser = New StringParser(_commandLine.Substring(windowPos), System.Globalization.NumberFormatInfo.InvariantInfo)

                If Not strParser.TryGetQuotedString(windowText) AndAlso Not strParser.TryGetWhiteSpaceQuotedItem(windowText) Then
                    Throw New MethodParserException(MethodParserExceptionType.UnableToParseName, New String() {strParser.GetRestOfString()})
                End If

                Try
                    ' Drops the two option letters, so -W10 gives 10. Text that is not a number
                    ' fails as InvalidStringContent.
                    _window = CInt(windowText.Substring(2))
                Catch ex As Exception
                    Throw New MethodParserException(MethodParserExceptionType.InvalidStringContent, New String() {windowText}, ex)

                End Try
            Else
                _window = 5
            End If

        End Sub
        Private _window As Integer
        Public ReadOnly Property FinishedTime() As Integer
            Get
                ' Execute time plus half the window, rounded up. For example, 100 with a window of
                ' 5 gives 102.5, so 103.
                Return CInt(System.Math.Ceiling(_executeTime + ReportPointWindow / 2))
            End Get
        End Property
        Public ReadOnly Property ReportPointWindow() As Integer
            Get
                Return _window
            End Get
        End Property
    End Class
End Namespace
