' Holds shared default values that dialogs use to prefill their fields and can overwrite, so the
' last accepted entry becomes the next default for the rest of the process. WaitDialogBox follows
' this pattern with WaitTime: it reads the value when creating a new command and writes the
' accepted value back. The two vial positions start empty and are filled from
' RackPopupForm.GetVialName the first time they are read. After that the result is cached until a
' setter empties the field again.
Imports Solrato.Environment

Public Class DefaultValues

    ''' <summary>
    ''' These initial values apply until some caller assigns a new default.
    ''' </summary>
    Private Shared _flow_st As Integer = 30
    ''' <summary>
    ''' Detection and flowpath are stored as plain text, and nothing in this class parses or checks
    ''' their format.
    ''' </summary>
    Private Shared _detection_st As String = "2-1,4-3"
    Private Shared _flowpath_st As String = "1,2,3,4"
    Private Shared _waitTime_st As Integer = 60
    Private Shared _injectContactTime_st As Integer = 60
    Private Shared _injectVialPosition_st As String = ""
    Private Shared _regenerationVialPosition_st As String = ""
    Private Shared _regenerationContactTime_st As Integer = 30
    Private Shared _regenerationHighViscousity_st As Boolean = False

    Public Shared Property Flow() As Integer
        Get
            Return _flow_st
        End Get
        Set(ByVal Value As Integer)
            _flow_st = Value
        End Set
    End Property

    Public Shared Property Detection() As String
        Get
            Return _detection_st
        End Get
        Set(ByVal Value As String)
            _detection_st = Value
        End Set
    End Property
    Public Shared Property FlowPath() As String
        Get
            Return _flowpath_st
        End Get
        Set(ByVal Value As String)
            _flowpath_st = Value
        End Set
    End Property
    Public Shared Property WaitTime() As Integer
        Get
            Return _waitTime_st
        End Get
        Set(ByVal Value As Integer)
            _waitTime_st = Value
        End Set

    End Property
    Public Shared Property InjectContactTime() As Integer
        Get
            Return _injectContactTime_st
        End Get
        Set(ByVal Value As Integer)
            _injectContactTime_st = Value
        End Set
    End Property
    Public Shared Property InjectVialPosition() As String
        Get
            ' An empty field, or Nothing because it compares equal to "", means no position is
            ' chosen yet, so the next read looks one up.
            If _injectVialPosition_st = "" Then
                ' The looked-up name is stored, so GetVialName runs only once unless the setter
                ' clears the field.
                _injectVialPosition_st = RackPopupForm.GetVialName(0)
            End If
            Return _injectVialPosition_st
        End Get
        Set(ByVal Value As String)
            ' Assigning "" here makes the next read perform the lookup again instead of returning
            ' an empty position.
            _injectVialPosition_st = Value
        End Set
    End Property
    Public Shared Property RegenerationVialPosition() As String
        Get
            If _regenerationVialPosition_st = "" Then
                ' This uses the same caching as the inject position, but passes -1 instead of 0 to
                ' the lookup.
                _regenerationVialPosition_st = RackPopupForm.GetVialName(-1)
            End If
            Return _regenerationVialPosition_st
        End Get
        Set(ByVal Value As String)
            _regenerationVialPosition_st = Value
        End Set
    End Property
    Public Shared Property RegenerationContactTime() As Integer
        Get
            Return _regenerationContactTime_st
        End Get
        Set(ByVal Value As Integer)
            _regenerationContactTime_st = Value
        End Set
    End Property
    ''' <summary>
    ''' The flag is only stored and returned, and no logic here depends on it.
    ''' </summary>
    Public Shared Property RegenerationHighViscousity() As Boolean
        Get
            Return _regenerationHighViscousity_st
        End Get
        Set(ByVal Value As Boolean)
            _regenerationHighViscousity_st = Value
        End Set
    End Property

End Class
