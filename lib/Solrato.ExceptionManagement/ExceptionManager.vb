Imports System.IO
Imports System.Text
Imports Solrato.ExceptionManagement.ExceptionHandlers

''' <summary>
''' Shows exceptions to the user and writes them to the log. The text comes from the handler
''' or the messages in the .config file of the assembly that defines the exception type (see
''' ExceptionMessageManager); otherwise from the exception itself.
''' </summary>
Public NotInheritable Class ExceptionManager

    Private Shared ReadOnly _instance As New ExceptionManager
    Private Shared ReadOnly _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(GetType(ExceptionManager))
    Private ReadOnly _handlers As New Hashtable

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As ExceptionManager
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>Logs the exception and shows its message in a message box over the owner (a window, or Nothing).</summary>
    Public Function ShowDialog(ByVal owner As Object, ByVal exception As Exception) As DialogResult
        LogException(exception)
        Dim message As ExceptionMessage = GetMessage(exception, False)
        Dim text As New StringBuilder(message.Message)
        If Not String.IsNullOrEmpty(message.Measure) Then text.Append(vbCrLf & vbCrLf & message.Measure)
        If Not String.IsNullOrEmpty(message.Code) Then text.Append(vbCrLf & vbCrLf & "Error code: " & message.Code)
        Dim caption As String = message.Caption
        If String.IsNullOrEmpty(caption) Then caption = "Error"
        Return MessageBox.Show(TryCast(owner, IWin32Window), text.ToString(), caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

    Public Sub LogException(ByVal exception As Exception)
        Dim level As log4net.Core.Level = log4net.Core.Level.Error
        If TypeOf exception Is SolratoException Then level = CType(exception, SolratoException).Level
        _log.Logger.Log(GetType(ExceptionManager), level, GetDetailedMessage(exception), exception)
    End Sub

    ''' <summary>
    ''' Returns the exception as a SolratoException (itself if it is one, else one holding it
    ''' as inner exception) and logs it; the caller goes on.
    ''' </summary>
    Public Function WrapException(ByVal exception As Exception) As SolratoException
        Dim wrapped As SolratoException = TryCast(exception, SolratoException)
        If wrapped Is Nothing Then wrapped = New SolratoException(exception)
        LogException(wrapped)
        Return wrapped
    End Function

    ''' <summary>Type, message, code, measure and arguments of the exception, one per line.</summary>
    Public Function GetDetailedMessage(ByVal exception As Exception) As String
        Dim message As ExceptionMessage = GetMessage(exception, True)
        Dim text As New StringBuilder
        text.AppendLine("Exception: " & exception.GetType().FullName)
        Dim solratoException As SolratoException = TryCast(exception, SolratoException)
        If solratoException IsNot Nothing Then text.AppendLine("Type: " & solratoException.Type)
        text.AppendLine("Message: " & message.Message)
        If Not String.IsNullOrEmpty(message.Code) Then text.AppendLine("Code: " & message.Code)
        If Not String.IsNullOrEmpty(message.Measure) Then text.AppendLine("Measure: " & message.Measure)
        If solratoException IsNot Nothing AndAlso solratoException.Arguments.Length > 0 Then
            text.AppendLine("Arguments: " & String.Join(", ", solratoException.Arguments))
        End If
        Return text.ToString()
    End Function

    Private Function GetMessage(ByVal exception As Exception, ByVal detailed As Boolean) As ExceptionMessage
        Dim typeName As String = exception.GetType().FullName
        Dim message As ExceptionMessage = Nothing
        Try
            Dim assemblyFile As String = exception.GetType().Assembly.Location
            If assemblyFile.Length > 0 Then
                Dim configFile As String = assemblyFile & ".config"
                Dim handler As IExceptionHandler = GetHandler(ExceptionMessageManager.Instance.GetHandlerTypeName(configFile))
                If handler IsNot Nothing Then
                    If detailed Then
                        message = handler.GetDetailedMessage(exception, typeName)
                    Else
                        message = handler.GetMessage(exception, typeName)
                    End If
                End If
                If message Is Nothing AndAlso TypeOf exception Is SolratoException Then
                    message = ExceptionMessageManager.Instance.GetMessage(Path.GetFileName(configFile), Path.GetDirectoryName(configFile), typeName, CType(exception, SolratoException).Type, exception)
                End If
            End If
        Catch ex As Exception
            ' A broken message configuration must not hide the exception being reported.
            _log.Error("Failed to get the message for " & typeName, ex)
        End Try
        If message Is Nothing Then message = New ExceptionMessage(Nothing, exception.Message, Nothing, Nothing)
        Return message
    End Function

    Private Function GetHandler(ByVal handlerTypeName As String) As IExceptionHandler
        If handlerTypeName Is Nothing Then Return Nothing
        SyncLock _handlers
            If Not _handlers.ContainsKey(handlerTypeName) Then
                _handlers(handlerTypeName) = Activator.CreateInstance(System.Type.GetType(handlerTypeName, True))
            End If
            Return CType(_handlers(handlerTypeName), IExceptionHandler)
        End SyncLock
    End Function

End Class
