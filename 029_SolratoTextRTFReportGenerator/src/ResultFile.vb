Option Explicit On
Option Strict On

Imports Solrato.Data.ControlDataManagement

''' <summary>
''' The result file a report script runs over. The file is read when the object is made and is
''' not kept open: its file tags select the script's protocol, and SaveAs writes a copy of it.
''' </summary>
Public Class ResultFile

    Private _loadFileName As String
    Private _displayFileName As String
    Private _fileTags As New List(Of String)
    Private _reportPoints As New ReportPointTable

    Public Sub New(ByVal fileName As String)
        Me.New(fileName, fileName)
    End Sub

    ''' <param name="loadFileName">The file that is read, e.g. a copy of a file in use.</param>
    ''' <param name="displayFileName">The name the user knows the file by; errors name it.</param>
    Public Sub New(ByVal loadFileName As String, ByVal displayFileName As String)
        _loadFileName = loadFileName
        _displayFileName = displayFileName
        Dim data As DataManager = Open()
        Try
            For Each tag As FileTagItem In data.FileTags
                _fileTags.Add(tag.Value)
            Next
            _reportPoints.InitializeTableFromTabLFSeparatedText(data.GetReportPointTable(Globalization.NumberFormatInfo.InvariantInfo).ToString())
        Finally
            data.CloseFile()
        End Try
    End Sub

    Public ReadOnly Property FileTags() As String()
        Get
            Return _fileTags.ToArray
        End Get
    End Property

    ''' <summary>The report points of the file's curves, a row each (columns Cycle, Fc, Curve, Id, AbsResp, RelResp, ...).</summary>
    Public ReadOnly Property ReportPoints() As ReportPointTable
        Get
            Return _reportPoints
        End Get
    End Property

    ''' <summary>Saves the result file, as it was read, under another name.</summary>
    Public Sub SaveAs(ByVal fileName As String)
        Dim data As DataManager = Open()
        Try
            data.SaveResultFileAs(fileName)
        Catch ex As Exception
            Throw New RTFReportException(RTFReportExceptionType.FailedToCreateBLRFile, New String() {fileName}, ex)
        Finally
            data.CloseFile()
        End Try
    End Sub

    Private Function Open() As DataManager
        Dim data As New DataManager(Application.ProductName, Application.ProductVersion)
        Try
            data.OpenResultFile(_loadFileName)
        Catch ex As FileIOException
            Dim type As RTFReportExceptionType
            Select Case ex.Type
                Case FileIOExceptionType.FileNotFound, FileIOExceptionType.DirectoryNotFound
                    type = RTFReportExceptionType.InvalidResultFileName
                Case FileIOExceptionType.FileLocked, FileIOExceptionType.UnauthorizedAccess
                    type = RTFReportExceptionType.ResultFileIsInUse
                Case FileIOExceptionType.BadResultFileFormat, FileIOExceptionType.BadSolratoFileFormat, FileIOExceptionType.BadFileType
                    type = RTFReportExceptionType.InvalidResultFileFormat
                Case Else
                    type = RTFReportExceptionType.UnexpectedBData2Error
            End Select
            Throw New RTFReportException(type, New String() {_displayFileName}, ex)
        Catch ex As ControlDataManagementException
            ' Only a file in use, whose read-only snapshot nobody asked for, ends up here.
            Throw New RTFReportException(RTFReportExceptionType.ResultFileIsInUse, New String() {_displayFileName}, ex)
        End Try
        Return data
    End Function

End Class
