' Finds the Windows user's access level once through group role checks and caches it in a shared
' field. The property and both comparison functions read only that cache, and the debug setter
' overwrites it for all callers.
Imports System.Security.Principal

''' <summary>
''' Access level of the user running the program, read once from the user's membership of the
''' groups BIAadministrator, BIAdeveloper and BIAuser; the highest level wins.
''' </summary>
Public Class CurrentUserAccessLevel

    ''' <summary>
    ''' The shared initializer runs once, when the class is first used, so group membership changes
    ''' are not seen until the process restarts.
    ''' </summary>
    Private Shared _currentUserLevel As SolratoUserAccessLevels = ReadCurrentUserLevel()

    Public Shared ReadOnly Property CurrentUserLevel() As SolratoUserAccessLevels
        Get
            Return _currentUserLevel
        End Get
    End Property

    Public Shared Function HaveExacltyRequiredAccessLevel(ByVal requiredLevel As SolratoUserAccessLevels) As Boolean
        Return _currentUserLevel = requiredLevel
    End Function

    Public Shared Function HaveAtleastRequiredAccessLevel(ByVal requiredLevel As SolratoUserAccessLevels) As Boolean
        ' Compares the underlying enum values, so the result depends on the order of the
        ' SolratoUserAccessLevels members.
        Return _currentUserLevel >= requiredLevel
    End Function

    Public Shared Sub SetCurrentUserLevel_DEBUGONLY(ByVal level As SolratoUserAccessLevels)
        ' Nothing restores the level read from Windows afterwards.
        _currentUserLevel = level
    End Sub

    Private Shared Function ReadCurrentUserLevel() As SolratoUserAccessLevels
        Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
        ' The checks run from highest to lowest, so a member of several groups gets the first
        ' match.
        If principal.IsInRole(BIAUSER_ADMIN) Then Return SolratoUserAccessLevels.Administrator
        If principal.IsInRole(BIAUSER_DEVELOPER) Then Return SolratoUserAccessLevels.Developer
        If principal.IsInRole(BIAUSER_USER) Then Return SolratoUserAccessLevels.User
        Return SolratoUserAccessLevels.NotMemberOfAnySolratoGroup
    End Function

End Class
