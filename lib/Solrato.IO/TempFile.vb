Imports System.IO

''' <summary>
''' An empty file with a new name in the temporary folder ("prefix" plus four hex digits,
''' ".tmp"). It is deleted by Dispose or, failing that, when the object is collected.
''' </summary>
Public Class TempFile
    Implements IDisposable

    Private _tempFileName As String

    Public Sub New(ByVal prefix As String)
        _tempFileName = GetTempFileName(prefix)
    End Sub

    Public ReadOnly Property TempFileName() As String
        Get
            Return _tempFileName
        End Get
    End Property

    ''' <summary>Creates an empty temporary file and returns its name; the caller deletes it.</summary>
    Public Shared Function GetTempFileName(ByVal prefix As String) As String
        Dim random As New Random()
        Do
            Dim name As String = Path.Combine(Path.GetTempPath(), prefix & random.Next(&H10000).ToString("X4") & ".tmp")
            Try
                Using New FileStream(name, FileMode.CreateNew)
                End Using
                Return name
            Catch ex As IOException When File.Exists(name)
                ' Name taken: try another.
            End Try
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Delete()
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Delete()
    End Sub

    Private Sub Delete()
        If _tempFileName Is Nothing Then Return
        Try
            File.Delete(_tempFileName)
        Catch ex As IOException
            ' Still open elsewhere; the temporary folder keeps it.
        Catch ex As UnauthorizedAccessException
        End Try
        _tempFileName = Nothing
    End Sub

End Class
