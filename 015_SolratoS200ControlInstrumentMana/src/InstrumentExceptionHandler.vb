' Turns exceptions of type InstrumentException into ExceptionMessage objects for the exception
' management framework. The constructor reads a table of error codes and texts from an ini
' section. GetMessage splits an instrument error code into a major and a minor part and builds the
' message from the matching texts. ErrorBox, and every type without its own case, uses templates
' from the executing assembly's .config file through ExceptionMessageManager. GetDetailedMessage
' gives the same result as GetMessage, and any other exception type yields Nothing.
Imports Solrato.ExceptionManagement
Imports Solrato.ExceptionManagement.ExceptionHandlers
Imports log4net
Imports System.Configuration
Imports System.Reflection
Imports System.Resources

''' <summary>
''' Translates instrument exceptions into exception messages.
''' </summary>
Public Class InstrumentExceptionHandler
    Implements IExceptionHandler

    Private Const _INSTRUMENT_DETAILED_TYPE As String = "InstrumentDetailed"
    Private Const _CONFIG_FILE As String = "OS9_err_SPRAC_Beta1.ini"
    Private Const _CONFIG_SECTION As String = "ERROR CODE LIST SPRAC Beta 1"
    Private Const _OS9_ERRORBOX_IN_MODULE_TYPE As String = "OS9ErrorBoxInModule"
    Private Const _OS9_ERRORBOX_IN_FILE_TYPE As String = "OS9ErrorBoxInFile"
    Private Const _OS9_ERRORBOX_TYPE As String = "OS9ErrorBox"
    Private Const _SEQUENCE_ERRORBOX_IN_MODULE_TYPE As String = "SequenceErrorBoxInModule"
    Private Const _SEQUENCE_ERRORBOX_IN_FILE_TYPE As String = "SequenceErrorBoxInFile"
    Private Const _SEQUENCE_ERRORBOX_TYPE As String = "SequenceErrorBox"

    ''' <summary>
    ''' Maps the code part of each configured line to its text; GetMessage looks up keys of the
    ''' forms major:minor, major alone, and 000:minor.
    ''' </summary>
    Private _errorMessages As Hashtable = New Hashtable
    Private Shared ReadOnly _log As ILog = Solrato.LogManagement.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    Private Shared _resourceManager As ResourceManager = New ResourceManager("ExceptionManagement", [Assembly].GetExecutingAssembly())

    Public Sub New()
        Dim lines As ArrayList = New ArrayList
        Try
            ' A ConfigurationErrorsException from this call is logged and leaves the table empty,
            ' so every OS9 or sequence code then gets the "not specified" message; other exception
            ' types are not caught here.
            lines = CType(Solrato.ConfigurationManagement.ConfigurationManager.Instance.GetSection(_CONFIG_SECTION, _CONFIG_FILE), ArrayList)
            If lines IsNot Nothing Then
                For Each line As String In lines
                    Try
                        ' Each line is split at its first space into code and text, e.g. "002:003
                        ' some text" gives the code "002:003". A line with no space makes
                        ' Substring throw, and a repeated code makes Add throw; either way the
                        ' line is logged and skipped, so the first occurrence of a code wins.
                        Dim pos As Integer = line.IndexOf(" ")
                        Dim code As String = line.Substring(0, pos)
                        Dim text As String = line.Substring(pos + 1)
                        _errorMessages.Add(code, text)
                        _log.Debug("Adding " & code & "=" & text)
                    Catch ex As Exception
                        _log.Error("Error in line: " & line & " " & ex.ToString())
                    End Try
                Next
            End If
        Catch ex As ConfigurationErrorsException
            _log.Error("Could not get section " & _CONFIG_SECTION & " from file " & _CONFIG_FILE)
        End Try
    End Sub

    Public Function GetMessage(ByVal exception As Exception, ByVal exceptionTypeName As String) As ExceptionMessage Implements IExceptionHandler.GetMessage
        If _log.IsDebugEnabled Then
            _log.Debug("Handling exception type: " & exception.GetType().FullName)
        End If
        Dim message As ExceptionMessage
        Dim key As String
        Dim minor As String
        Dim major As String
        Dim text As String
        Dim template As ExceptionMessage
        ' The config file is the executing assembly's file name plus ".config", in the
        ' assembly's folder.
        Dim configPath As String = [Assembly].GetExecutingAssembly().Location
        Dim configFile As String = System.IO.Path.GetFileName(configPath) & ".config"
        configPath = System.IO.Path.GetDirectoryName(configPath)
        ' Only InstrumentException is handled; any other exception returns Nothing.
        If TypeOf exception Is InstrumentException Then
            Dim instrExc As InstrumentException = CType(exception, InstrumentException)
            Select Case instrExc.Type
                Case InstrumentExceptionType.ErrorBox
                    template = ExceptionMessageManager.Instance.GetMessage(configFile, configPath, exception.GetType().FullName, instrExc.Type.ToString(), exception)
                    ' Caption, code and measure come from the configured template, while the text
                    ' is the exception's own message.
                    message = New ExceptionMessage(template.Caption, exception.Message, template.Code, template.Measure)

                Case InstrumentExceptionType.OS9ErrorBox
                    ' The error code packs both parts into one integer: major is the quotient and
                    ' minor the remainder of division by 256, each padded to three digits. For
                    ' example, 515 gives major "002", minor "003" and the key "002:003".
                    major = Format(instrExc.ErrorCode \ 256, "000")
                    minor = Format(instrExc.ErrorCode Mod 256, "000")
                    key = major & ":" & minor
                    ' An exact major:minor entry is used first; otherwise the major text and the
                    ' minor text are combined, and if either is missing a generic text names only
                    ' the key.
                    If _errorMessages.ContainsKey(key) Then
                        template = New ExceptionMessage(Nothing, "An OS9Exception [{0}] has occured when communicating with the instrument.\\n{1}", "92", "Contact the system administrator")
                        text = CStr(_errorMessages(key))
                        ' The array gives the key, then the text, for placeholders {0} and {1}.
                        template.ReplaceInMessage(instrExc, New String() {key, text})
                        message = New ExceptionMessage(template.Caption, template.Message, template.Code, template.Measure)
                    Else
                        ' Minor texts are looked up under major 000, e.g. "000:003".
                        minor = "000:" & minor
                        If _errorMessages.ContainsKey(major) AndAlso _errorMessages.ContainsKey(minor) Then
                            Dim majorText As String = CStr(_errorMessages(major))
                            Dim minorText As String = CStr(_errorMessages(minor))
                            template = New ExceptionMessage(Nothing, "An OS9Exception [{0}] has occured when communicating with the instrument.\\n{1} {2}", "92", "Contact the system administrator")
                            template.ReplaceInMessage(instrExc, New String() {key, majorText, minorText})
                        Else
                            template = New ExceptionMessage(Nothing, "An OS9Exception [{0}] has occured when communicating with the instrument:\\nThe code is not specified in the configuration.", "92", "Contact the system administrator")
                            template.ReplaceInMessage(instrExc, New String() {key})
                        End If
                        message = New ExceptionMessage(template.Caption, template.Message, template.Code, template.Measure)
                    End If

                Case InstrumentExceptionType.SequenceErrorBox
                    ' Same decoding and lookup order as the OS9 case, with the sequence line
                    ' number as the second value in each array.
                    major = Format(instrExc.ErrorCode \ 256, "000")
                    minor = Format(instrExc.ErrorCode Mod 256, "000")
                    key = major & ":" & minor
                    If _errorMessages.ContainsKey(key) Then
                        template = New ExceptionMessage(Nothing, "An SequenceException [{0}] on line {1} has occured when when running instrument commands:\\n{2}", "92", "Contact the system administrator")
                        text = CStr(_errorMessages(key))
                        template.ReplaceInMessage(instrExc, New String() {key, instrExc.Line.ToString(), text})
                        message = New ExceptionMessage(template.Caption, template.Message, template.Code, template.Measure)
                    Else
                        minor = "000:" & minor
                        If _errorMessages.ContainsKey(major) AndAlso _errorMessages.ContainsKey(minor) Then
                            Dim majorText As String = CStr(_errorMessages(major))
                            Dim minorText As String = CStr(_errorMessages(minor))
                            template = New ExceptionMessage(Nothing, "An SequenceException [{0}] on line {1} has occured when when running instrument commands:\\n{2} {3}", "92", "Contact the system administrator")
                            template.ReplaceInMessage(instrExc, New String() {key, instrExc.Line.ToString(), majorText, minorText})
                        Else
                            template = New ExceptionMessage(Nothing, "An SequenceException [{0}] on line {1} has occured when running instrument commands.\\nThe code is not specified in the configuration.", "92", "Contact the system administrator")
                            template.ReplaceInMessage(instrExc, New String() {key, instrExc.Line.ToString()})
                        End If
                        message = New ExceptionMessage(template.Caption, template.Message, template.Code, template.Measure)
                    End If

                Case Else
                    ' Other types use the configured message as it is.
                    message = ExceptionMessageManager.Instance.GetMessage(configFile, configPath, exception.GetType().FullName, instrExc.Type.ToString(), exception)
            End Select
        Else
            message = Nothing
        End If
        Return message
    End Function

    Public Function GetDetailedMessage(ByVal exception As Exception, ByVal exceptionTypeName As String) As ExceptionMessage Implements IExceptionHandler.GetDetailedMessage
        If _log.IsDebugEnabled Then
            _log.Debug("Handling exception type: " & exception.GetType().FullName)
        End If
        ' Returns the same message as GetMessage; no extra detail is added.
        Return GetMessage(exception, exceptionTypeName)
    End Function

End Class
