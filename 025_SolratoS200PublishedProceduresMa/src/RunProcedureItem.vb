' Pairs a published procedure with one chosen version. It can check whether the procedure file on
' disk still has the same active version number as the procedure held in memory.
Imports System.IO

Public Class RunProcedureItem

    Private _selectedVersion As PublishedProcedureVersionItem
    Private _procedure As PublishedProcedureItem

    Friend Sub New(ByVal procedure As PublishedProcedureItem, ByVal version As PublishedProcedureVersionItem)

        _selectedVersion = version
        _procedure = procedure

    End Sub


    Public ReadOnly Property PublishedProcedure() As PublishedProcedureItem
        Get
            Return _procedure
        End Get
    End Property

    Public ReadOnly Property SelectedVersion() As PublishedProcedureVersionItem
        Get
            Return _selectedVersion
        End Get
    End Property

    Public Function VerifyThatSelectedVersionIsActive() As Boolean

        ' A deleted file is reported by throwing, not by returning False.
        If Not File.Exists(_procedure.FileName) Then
            Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.ProcedureHasChanged_FileDoesNotExist)
        End If
        Try
            Dim pp As New PublishedProcedureItem
            pp.Open(_procedure.FileName, True)
            ' Compares the active versions of the file and the in-memory procedure, not the
            ' selected version.
            If Not pp.ActiveVersion.Version = _procedure.ActiveVersion.Version Then
                Return False
            End If
        Catch ex As Exception
            ' Any exception while reopening the file, checking its hash or comparing counts as
            ' changed and returns False.
            Return False
        End Try

        Return True

    End Function

End Class
