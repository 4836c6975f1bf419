' Copies a file in 4 KB chunks. The source is opened with FileShare.ReadWrite, so the open does
' not require other processes to have stopped writing to it. Preconditions are checked first: a
' missing source, or an existing destination when overwrite is False, throws
' SharedModulesException carrying the path. With overwrite True, the destination is deleted
' beforehand. The destination is then opened with CreateNew, so the open fails if a file reappears
' there after the delete. Any stream error is wrapped as FileCopyFailure with both paths.
Imports System.IO

Public Class ProtectedFolder

    Public Shared Sub FileCopy(ByVal sourceFileName As String, ByVal destinationFileName As String, ByVal overwrite As Boolean)
        If (Not File.Exists(sourceFileName)) Then
            Throw New SharedModulesException(SharedModulesExceptionType.FileCopySourceFileDoesNotExist, _
                                             New String() {sourceFileName})
        End If
        If (File.Exists(destinationFileName)) Then
            If (overwrite) Then
                Try
                    File.Delete(destinationFileName)
                Catch ex As Exception
                    Throw New SharedModulesException(SharedModulesExceptionType.FileCopyFailedToOverwrite, _
                                                     New String() {destinationFileName}, ex)
                End Try
            Else
                Throw New SharedModulesException(SharedModulesExceptionType.FileCopyDestinationAlreadyExist, _
                                                 New String() {destinationFileName})
            End If
        End If
        Dim source As FileStream
        Dim dest As FileStream
        Try
            ' Open the source file with shared read access
            source = File.Open(sourceFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            Try
                dest = File.Open(destinationFileName, FileMode.CreateNew, FileAccess.Write)

                Try
                    ' Read and write 4K at a time
                    Dim buffer(4096) As Byte
                    Dim bytesRead As Integer
                    Do
                        bytesRead = source.Read(buffer, 0, 4096)
                        ' A zero-byte read marks the end of the file. A partial read writes only
                        ' the bytesRead bytes that were filled.
                        If (bytesRead = 0) Then Exit Do
                        dest.Write(buffer, 0, bytesRead)
                    Loop

                Finally
                    ' The nested Finally blocks close the destination before the source, and both
                    ' streams close even when copying throws, before the outer Catch wraps the
                    ' error.
                    dest.Close()
                End Try
            Finally
                source.Close()
            End Try
        Catch ex As Exception
            Throw New SharedModulesException(SharedModulesExceptionType.FileCopyFailure, _
                                             New String() {sourceFileName, destinationFileName}, ex)
        End Try
    End Sub

End Class
