Imports System.IO

Public Enum TransactedFileWriterModes
    ''' <summary>The destination must exist; the working copy starts with its content.</summary>
    WriteAccess
    ''' <summary>The destination is created if missing; the working copy starts empty.</summary>
    Create
End Enum

Public Enum TransactionEndTypes
    ''' <summary>The working copy replaces the destination's content.</summary>
    CommitTransaction
    ''' <summary>The working copy goes back to what it was at BeginTransaction.</summary>
    AbortTransaction
    ''' <summary>The transaction ends and the working copy stays as it is, uncommitted.</summary>
    DiscardUndo
End Enum

''' <summary>
''' Holds a destination file open for writing (others may only read it) and lets the caller work
''' on a temporary copy, TempFileName. Changes reach the destination only when a transaction is
''' committed; an aborted transaction puts the copy back as it was when the transaction began.
''' </summary>
Public Class TransactedFileWriter

    Private ReadOnly _destinationFile As String
    Private ReadOnly _tempFileName As String
    Private _destination As FileStream
    Private _undoFileName As String

    ''' <summary>
    ''' Throws FileNotFoundException in WriteAccess mode when the file is missing, IOException
    ''' when another writer holds it and UnauthorizedAccessException without write rights.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal mode As TransactedFileWriterModes)
        _destinationFile = Path.GetFullPath(fileName)
        Dim fileMode As FileMode = System.IO.FileMode.Open
        If mode = TransactedFileWriterModes.Create Then fileMode = System.IO.FileMode.OpenOrCreate
        _destination = New FileStream(_destinationFile, fileMode, FileAccess.ReadWrite, FileShare.Read)
        _tempFileName = TempFile.GetTempFileName("tfw")
        If mode = TransactedFileWriterModes.WriteAccess Then
            Using copy As New FileStream(_tempFileName, System.IO.FileMode.Create)
                _destination.CopyTo(copy)
            End Using
        End If
    End Sub

    Public ReadOnly Property DestinationFile() As String
        Get
            Return _destinationFile
        End Get
    End Property

    ''' <summary>The working copy.</summary>
    Public ReadOnly Property TempFileName() As String
        Get
            Return _tempFileName
        End Get
    End Property

    Public ReadOnly Property TransactionActive() As Boolean
        Get
            Return _undoFileName IsNot Nothing
        End Get
    End Property

    ''' <summary>Keeps the working copy's content for an abort and returns the working copy's name.</summary>
    Public Function BeginTransaction() As String
        If _undoFileName Is Nothing Then _undoFileName = TempFile.GetTempFileName("tfu")
        File.Copy(_tempFileName, _undoFileName, True)
        Return _tempFileName
    End Function

    Public Sub EndTransaction(ByVal endType As TransactionEndTypes)
        Select Case endType
            Case TransactionEndTypes.CommitTransaction
                Commit()
            Case TransactionEndTypes.AbortTransaction
                If _undoFileName IsNot Nothing Then File.Copy(_undoFileName, _tempFileName, True)
        End Select
        If _undoFileName IsNot Nothing Then
            File.Delete(_undoFileName)
            _undoFileName = Nothing
        End If
    End Sub

    ''' <summary>Aborts an active transaction, releases the destination and deletes the working copy.</summary>
    Public Sub Close()
        If _destination Is Nothing Then Return
        If TransactionActive Then EndTransaction(TransactionEndTypes.AbortTransaction)
        _destination.Close()
        _destination = Nothing
        File.Delete(_tempFileName)
    End Sub

    Private Sub Commit()
        Try
            _destination.SetLength(0)
            Using copy As New FileStream(_tempFileName, System.IO.FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                copy.CopyTo(_destination)
            End Using
            _destination.Flush()
        Catch ex As DirectoryNotFoundException
            Throw New TransactedFileException(TransactedFileExceptionTypes.DestinationFileOffline, _destinationFile, ex)
        Catch ex As IOException
            Select Case ex.HResult And &HFFFF
                Case 39, 112 ' ERROR_HANDLE_DISK_FULL, ERROR_DISK_FULL
                    Throw New TransactedFileException(TransactedFileExceptionTypes.NoSpaceLeft, _destinationFile, ex)
                Case 21, 53, 55, 64, 67 ' not ready, bad net path, device gone, net name deleted, bad net name
                    Throw New TransactedFileException(TransactedFileExceptionTypes.DestinationFileOffline, _destinationFile, ex)
            End Select
            Throw
        End Try
    End Sub

End Class
