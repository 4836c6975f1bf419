' Finds command classes in DLLs and creates instances of them by class name. A lazily created
' single instance reads the method-run configuration section once. It then either scans every
' *.dll in the configured folder or loads only the listed files, recording each type that derives
' from BaseCommand against the assembly that holds it. CreateCmdInstance and
' GetAllAvailiableCommands read that record, and Dispose drops the instance so the next access to
' Instance rebuilds it from configuration.
Imports System
Imports System.Reflection
Imports System.Configuration

Imports Solrato.Framework
Imports Solrato.ConfigurationManagement
Imports Solrato.ExceptionManagement
Imports Solrato.LogManagement
Imports Solrato.MethodRun.Util

Friend Class CommandFactory
    Implements IDisposable

#Region " Private Members "

    Private Shared _log As log4net.ILog

    Private Shared _Instance As CommandFactory
    ''' <summary>
    ''' Maps each command type's full name to the Assembly it was loaded from, in discovery order.
    ''' </summary>
    Private _ClassNameList As KeyValueList

    Private Const METHOD_RUN_CONFIGURATION_SECTION_NAME As String = "Solrato.MethodRun.Model/methodRunConfiguration"
    Private Const METHOD_RUN_COMMAND_DLL_PATH As String = "Solrato.MethodRun.Model/CommandFactory/MethodRunCommandDllPath"

#End Region

#Region " Public Methods "

#Region " Non abstract or virtual "

    ''' <summary>
    ''' The first access runs the constructor, so configuration and DLL errors surface here as
    ''' exceptions.
    ''' </summary>
    Friend Shared ReadOnly Property Instance() As CommandFactory
        Get
            If _Instance Is Nothing Then
                _Instance = New CommandFactory
            End If
            Return _Instance
        End Get
    End Property

#End Region

#End Region

#Region " Private Methods "

    Private Sub New()
        Dim msg As String = ""

        _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        _log.Debug("Creating singleton " & Me.GetType.ToString)

        _ClassNameList = New KeyValueList
        Dim modelConfig As ModelConfiguration

        modelConfig = CType(ConfigurationManagement.ConfigurationManager.Instance.GetSection(METHOD_RUN_CONFIGURATION_SECTION_NAME), ModelConfiguration)
        If modelConfig Is Nothing Then
            Throw New ConfigurationErrorsException("Could not find model section " & METHOD_RUN_CONFIGURATION_SECTION_NAME & ".")
        End If
        msg = modelConfig.commandPath

        ' Only a missing path is rejected here; an empty or wrong path fails later, when the
        ' folder is opened.
        If msg Is Nothing Then
            Throw New ModelException("Could not retrieve command DLL path from configuration file.")
        End If

        Dim listOfCommands As ArrayList

        Dim myModelConfiguration As ModelConfiguration = CType(ConfigurationManagement.ConfigurationManager.Instance.GetSection(METHOD_RUN_CONFIGURATION_SECTION_NAME), ModelConfiguration)
        listOfCommands = myModelConfiguration.ListOfCommands

        ' Without a command list, every DLL in the folder is scanned and files that yield nothing
        ' are tolerated; with a list, each named file must yield at least one command.
        If listOfCommands Is Nothing Then
            FetchAllDlls(msg)
        Else
            'LOAD FROM MODEL-CONFIG
            LoadCommandDlls(msg, listOfCommands)
        End If
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        _Instance = Nothing
    End Sub

    Private Sub FetchAllDlls(ByVal dllPath As String)
        _log.Debug("FetchAllDlls: Loading commands from command DLL path '" & dllPath & "'")

        Dim dirInfo As IO.DirectoryInfo
        Try
            dirInfo = New IO.DirectoryInfo(dllPath)
        Catch ex As Exception
            Throw New ModelException("CommandFactory.FetchAllDlls: DirectoryInfo could not be created based on the path '" & dllPath & "'.")
        End Try

        If Not dirInfo.Exists Then
            Throw New ModelException("CommandFactory.FetchAllDlls: The directory '" & dllPath & "' for command DLLs does not exist.")
        End If

        Dim fileInfo As IO.FileInfo
        For Each fileInfo In dirInfo.GetFiles("*.dll")
            LoadAssembly(fileInfo.FullName)
        Next fileInfo
    End Sub

    Private Sub LoadCommandDlls(ByVal dllPath As String, ByVal listOfCommands As ArrayList)
        _log.Debug("LoadCommandsDlls: Loading commands from command DLL path '" & dllPath & "'")

        Dim dirInfo As IO.DirectoryInfo
        Try
            dirInfo = New IO.DirectoryInfo(dllPath)
        Catch ex As Exception
            Throw New ModelException("CommandFactory.LoadCommandsDlls: DirectoryInfo could not be created based on the path '" & dllPath & "'.")
        End Try

        If Not dirInfo.Exists Then
            Throw New ModelException("CommandFactory.LoadCommandsDlls: The directory '" & dllPath & "' for command DLLs does not exist.")
        End If

        Dim tmpFilePath As String
        Dim i As Integer
        For i = 0 To listOfCommands.Count - 1
            Dim countConfigured As Integer = _ClassNameList.Count
            ' Entries are file names joined to the folder's full path with a backslash.
            tmpFilePath = dirInfo.FullName & "\" & listOfCommands.Item(i).ToString
            LoadAssembly(tmpFilePath)
            ' A file counts as found only if it added at least one command. Example: if 3 commands
            ' were known before and still 3 after, the named file failed to load or held no
            ' command class, so loading stops with a ModelException.
            If countConfigured = _ClassNameList.Count Then
                Throw New ModelException("CommandFactory.LoadCommandsDlls: The command '" & listOfCommands.Item(i).ToString & "' is not found at the specified path.'" & dirInfo.FullName & "'")
            End If
        Next
    End Sub

    'We can not be sure that the command DLL file assembly could be loaded, e.g. an illegal data stream or a different runtime version.
    'If that happens, we just write a debug message and do not load anything.
    Private Sub LoadAssembly(ByVal dllName As String)
        Dim assm As Assembly

        Try
            assm = Assembly.LoadFrom(dllName)
        Catch
            _log.Debug("LoadAssembly: The file '" & dllName & "' failed to load as an assembly. Probably not a .NET DLL.")
            Exit Sub
        End Try

        ' Commands defined in the executing assembly are never registered.
        If Assembly.GetExecutingAssembly Is assm Then Exit Sub
        ' ignore commands within this assembly

        Try
            Dim types() As Type = assm.GetTypes
            Dim t As Type
            For Each t In types
                Dim tmpType As Type = t
                ' Walks up the base-type chain from t's parent, so a class deriving from
                ' BaseCommand at any depth is registered, while BaseCommand itself is not.
                While Not tmpType Is Nothing
                    tmpType = tmpType.BaseType
                    If Not tmpType Is Nothing AndAlso tmpType Is GetType(BaseCommand) Then
                        _ClassNameList.Add(t.FullName, assm) ' add class name for later creation
                        _log.Debug("LoadAssembly: Found a command named '" & t.FullName & "'.")
                        Exit While
                    End If
                End While
            Next
        Catch ex As Exception
            'Ignore the assembly if its types could not be loaded
        End Try
    End Sub

    Friend Function CreateCmdInstance(ByVal clsName As String, ByVal id As String) As BaseCommand
        Dim bc As Object = Nothing
        Dim assm As Assembly
        ' clsName must be a name registered during loading; the instance is created from the
        ' assembly recorded for it.
        assm = CType(_ClassNameList.ItemValue(clsName), Assembly)

        Try
            bc = assm.CreateInstance(clsName)
        Catch ex As Exception
            ExceptionManager.Instance.WrapException(ex)
        End Try
        ' Initialize receives the id before the command is handed back to the caller.
        CType(bc, BaseCommand).Initialize(id)
        Return CType(bc, BaseCommand)
    End Function

    Friend Function GetAllAvailiableCommands() As ArrayList
        Dim result As New ArrayList

        Dim i As Integer
        ' Names come back in the order in which the assemblies and their types were scanned.
        For i = 0 To _ClassNameList.Count - 1
            result.Add(_ClassNameList.Item(i).Key)
        Next

        Return result
    End Function
#End Region

End Class
