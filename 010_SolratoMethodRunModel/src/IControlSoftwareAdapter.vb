''' <summary>
''' Contract between the model and the instrument control software. It covers generating and reading
''' positions, fetching a result report point, ending a custom command with an exit action, running
''' a subsequence, saving and loading cycle templates as XmlDocument with a parent window, and
''' looking up ligand names. The nested enums supply the exit, form-return, subsequence and vial
''' codes.
''' </summary>
Public Interface IControlSoftwareAdapter
    ''' <summary>
    ''' positionsList is ByRef, so an implementation may replace the caller's instance, not just
    ''' fill it.
    ''' </summary>
    Function GeneratePositions(ByRef positionsList As Positions) As Boolean
    Function GetPositions(ByRef positionsList As Positions) As Boolean
    ''' <summary>
    ''' The point comes back through the ByRef resultReportPoint argument, and the Boolean is
    ''' reported separately.
    ''' </summary>
    Function GetResultReportPoint(ByVal reportPoint As String, ByVal cycleInstance As String, ByVal flowCell As String, ByRef resultReportPoint As IResultReportPoint) As Boolean
    Function CustomCommandKill(ByVal id As Integer, ByVal exitCode As Integer, ByVal exitAction As ExitCode) As Boolean
    Function RunSubSeq(ByVal subSeqCode As String, ByVal subSeqProgramType As SubSeqType) As String
    Function SaveCycleTemplate(ByVal cycleTemplate As System.Xml.XmlDocument, ByVal parent As System.Windows.Forms.IWin32Window) As Boolean
    Function LoadCycleTemplate(ByRef cycleTemplate As System.Xml.XmlDocument, ByVal parent As System.Windows.Forms.IWin32Window) As Boolean
    Function GetLigandName(ByVal flowCell As Integer, ByVal spot As Integer) As String

    Enum ExitCode As Integer
        exitCmd = 0
        exitAprog = 1
        exitMethod = 2
        keepRunning = 3
        errorExit = 4
    End Enum

    Enum FormReturnValue As Integer
        NextButtonPressed = 0
        BackButtonPressed = 1
        CloseButtonPressed = 2
    End Enum

    Enum SubSeqType As Integer
        sProg = 0
        aProg = 1
    End Enum

    Enum VialTypes As Integer
        vialNormal = 0
        vialSample = 1
        vialReagent = 2
        vialConditional = 3
        vialFull = 4
        vialLocked = 5
    End Enum
End Interface
