Namespace ExceptionHandlers

    ''' <summary>
    ''' Turns exceptions of one assembly into messages. An assembly names its handler in its
    ''' .config file (see ExceptionMessageManager); ExceptionManager asks it first.
    ''' Returning Nothing lets the configured messages decide.
    ''' </summary>
    Public Interface IExceptionHandler
        Function GetMessage(ByVal exception As Exception, ByVal exceptionTypeName As String) As ExceptionMessage
        Function GetDetailedMessage(ByVal exception As Exception, ByVal exceptionTypeName As String) As ExceptionMessage
    End Interface

End Namespace
