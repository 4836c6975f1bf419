Imports Solrato.MethodRun.Util

''' <summary>
''' A command read from a wizard section: the section name, the command class to create and the
''' variable and default values to set on it (either list may be Nothing).
''' </summary>
Public Class CommandDefinition
    Private _commandSection As String
    Private _commandClassName As String
    Private _variablesList As KeyValueList
    Private _defaultValues As KeyValueList

    Public Sub New(ByVal commandSection As String, ByVal commandClassName As String, ByVal variablesList As KeyValueList, ByVal defaultValues As KeyValueList)
        _commandSection = commandSection
        _commandClassName = commandClassName
        _variablesList = variablesList
        _defaultValues = defaultValues
    End Sub

    Public ReadOnly Property CommandSection() As String
        Get
            Return _commandSection
        End Get
    End Property

    Public ReadOnly Property CommandClassName() As String
        Get
            Return _commandClassName
        End Get
    End Property

    Public ReadOnly Property VariablesList() As KeyValueList
        Get
            Return _variablesList
        End Get
    End Property

    Public ReadOnly Property DefaultValues() As KeyValueList
        Get
            Return _defaultValues
        End Get
    End Property
End Class
