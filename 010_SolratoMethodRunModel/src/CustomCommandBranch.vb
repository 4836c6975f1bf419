Public Class CustomCommandBranch
    Private _customCommandBranchType As commandType
    Private _mdlCode As String
    ''' <summary>
    ''' The integer is stored as commandType without a range check, so a value outside 0 to 3 is
    ''' kept as given.
    ''' </summary>
    Public Sub New(ByVal commandBranchType As Integer)
        Me._customCommandBranchType = commandBranchType
    End Sub

    '-------------------------------------------------------------------------------------------------------- 
    'Name: mdlCode
    'Parameters:
    'input:
    'returns: values of private variable _mdlCode
    'function: encapsulates the private variable _mdlCode
    '-------------------------------------------------------------------------------------------------------- 
    Public Property mdlCode() As String
        Get
            Return Me._mdlCode
        End Get
        Set(ByVal value As String)
            Me._mdlCode = value
        End Set
    End Property

    '-------------------------------------------------------------------------------------------------------- 
    'Name: customCommandBranchType
    'Parameters:
    'input:
    'returns: values of private variable _customCommandBranchType
    'function: encapsulates the private variable _customCommandBranchType
    '-------------------------------------------------------------------------------------------------------- 
    Public Property customCommandBranchType() As commandType
        Get
            Return Me._customCommandBranchType
        End Get
        Set(ByVal value As commandType)
            Me._customCommandBranchType = value
        End Set
    End Property

    ''' <summary>
    ''' Values are fixed numbers because the constructor receives them as integers. Renumbering
    ''' would change what callers' numbers select.
    ''' </summary>
    Public Enum commandType
        commandStructure = 0
        cycleEnd = 1
        methodEnd = 2
        stabilizationPeriod = 3
    End Enum

End Class
