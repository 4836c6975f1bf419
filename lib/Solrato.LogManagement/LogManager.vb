Imports System.IO
Imports log4net.Appender
Imports log4net.Layout

''' <summary>
''' Hands out log4net loggers. The first call configures log4net: from a log4net section in the
''' program's .config file when it has one, otherwise with a file appender writing the program's
''' log file Log\&lt;program&gt;.log in the program folder.
''' </summary>
Public NotInheritable Class LogManager

    Private Shared _configured As Boolean
    Private Shared ReadOnly _lock As New Object

    Private Sub New()
    End Sub

    Public Shared Function GetLogger(ByVal type As Type) As log4net.ILog
        Configure()
        Return log4net.LogManager.GetLogger(type)
    End Function

    ''' <summary>A logger by name, such as the name of a separate log (e.g. "InstrumentSWLog").</summary>
    Public Shared Function GetLogger(ByVal name As String) As log4net.ILog
        Configure()
        Return log4net.LogManager.GetLogger(Reflection.Assembly.GetCallingAssembly(), name)
    End Function

    Private Shared Sub Configure()
        SyncLock _lock
            If _configured Then Return
            _configured = True
            Dim configFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
            If configFile IsNot Nothing AndAlso File.Exists(configFile) AndAlso File.ReadAllText(configFile).Contains("<log4net") Then
                log4net.Config.XmlConfigurator.Configure(New FileInfo(configFile))
                Return
            End If
            Dim programName As String = "Solrato"
            Dim entry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If entry IsNot Nothing Then programName = entry.GetName().Name
            Dim layout As New PatternLayout("%date [%thread] %-5level %logger - %message%newline%exception")
            layout.ActivateOptions()
            Dim appender As New FileAppender()
            appender.File = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log"), programName & ".log")
            appender.AppendToFile = True
            appender.LockingModel = New FileAppender.MinimalLock()
            appender.Layout = layout
            appender.ActivateOptions()
            log4net.Config.BasicConfigurator.Configure(appender)
        End SyncLock
    End Sub

End Class
