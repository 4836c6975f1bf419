Imports System.IO

''' <summary>
''' A snapshot of a file: its content is copied to TempFileName, which the caller reads while
''' others may go on writing the source. Close deletes the copy.
''' </summary>
Public Class TransactedFileReader

    Private ReadOnly _sourceFile As String
    Private _tempFileName As String

    Public Sub New(ByVal fileName As String)
        _sourceFile = Path.GetFullPath(fileName)
        Using source As New FileStream(_sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            _tempFileName = TempFile.GetTempFileName("tfr")
            Using copy As New FileStream(_tempFileName, FileMode.Create)
                source.CopyTo(copy)
            End Using
        End Using
    End Sub

    Public ReadOnly Property SourceFile() As String
        Get
            Return _sourceFile
        End Get
    End Property

    Public ReadOnly Property TempFileName() As String
        Get
            Return _tempFileName
        End Get
    End Property

    Public Sub Close()
        If _tempFileName Is Nothing Then Return
        File.Delete(_tempFileName)
        _tempFileName = Nothing
    End Sub

End Class
