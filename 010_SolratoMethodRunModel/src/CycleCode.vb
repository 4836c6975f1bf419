' Holds the code-generation data for one cycle. That data is the APROG code text, a calling-code
' template and variable fields, which other assembly code sets and reads through Friend
' properties. Custom commands are added by id into a list. Later, GetCustomCommandBranch finds one
' of them by id and asks it which branch to run for a given cycle number.
Imports System.Reflection
Imports Solrato.LogManagement

Public Class CycleCode
    Private _log As log4net.ILog
    Private _cycleId As String
    Private _APROGCode As String
    Private _callingCodeTemplate As String
    Private _variableFields As FieldDataContainer
    Private _customCommandList As ArrayList
    Private _cycleVariableFields As ArrayList

    ''' <summary>
    ''' Both code strings start as "" and the custom command list starts empty. The two
    ''' variable-field properties stay Nothing until they are assigned.
    ''' </summary>
    Friend Sub New(ByVal refCycleId As String)
        cycleId = refCycleId
        _APROGCode = ""
        _callingCodeTemplate = ""
        _customCommandList = New ArrayList
        _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Friend Property APROGCode() As String
        Get
            Return _APROGCode
        End Get
        Set(ByVal Value As String)
            _APROGCode = Value
        End Set
    End Property

    Friend Property callingCodeTemplate() As String
        Get
            Return _callingCodeTemplate
        End Get
        Set(ByVal Value As String)
            _callingCodeTemplate = Value
        End Set
    End Property

    Friend Property cycleId() As String
        Get
            Return _cycleId
        End Get
        Set(ByVal Value As String)
            _cycleId = Value
        End Set
    End Property

    Friend Property variableFields() As FieldDataContainer
        Get
            Return _variableFields
        End Get
        Set(ByVal Value As FieldDataContainer)
            _variableFields = Value
        End Set
    End Property

    Friend Property cycleVariableFields() As ArrayList
        Get
            Return _cycleVariableFields
        End Get
        Set(ByVal Value As ArrayList)
            _cycleVariableFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Duplicate ids are not checked. Because the lookup stops at the first match, a later command
    ''' with the same id is never returned.
    ''' </summary>
    Friend Sub AddCustomCommand(ByVal custCmdId As String, ByVal condition As ConditionCommand, ByVal truePart As CustomCommandBranch, ByVal falsePart As CustomCommandBranch)
        Dim cusCmd As New CustomCommand(custCmdId, condition, truePart, falsePart)
        _customCommandList.Add(cusCmd)
    End Sub

    'Returns the appropriate CustomCommandBranch for a Customcommand.
    Friend Function GetCustomCommandBranch(ByVal custCmdId As String, ByVal currentCycle As Integer, _
                                           ByRef evaluationInformation As CustomCommand.evaluationInfo) _
                                           As CustomCommandBranch
        Dim cusCmd As CustomCommand
        For i As Integer = 0 To _customCommandList.Count - 1
            cusCmd = CType(_customCommandList.Item(i), CustomCommand)
            If String.Compare(custCmdId, cusCmd.custCommandId) = 0 Then
                _log.Debug("CustomCommand is found: " & custCmdId)
                Return cusCmd.GetCustCmdBranch(currentCycle, evaluationInformation)
            End If
        Next
        Return Nothing
    End Function
End Class
