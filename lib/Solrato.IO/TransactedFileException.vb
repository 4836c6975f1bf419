Imports Solrato.ExceptionManagement

Public Enum TransactedFileExceptionTypes
    ''' <summary>The disk of the destination file is full.</summary>
    NoSpaceLeft
    ''' <summary>The destination file's folder or drive cannot be reached (for example a network share).</summary>
    DestinationFileOffline
End Enum

''' <summary>A transacted write could not be committed to its destination.</summary>
<Serializable()> _
Public Class TransactedFileException
    Inherits SolratoException

    Public Sub New(ByVal type As TransactedFileExceptionTypes, ByVal destinationFile As String, ByVal innerException As Exception)
        MyBase.New(type.ToString(), New String() {destinationFile}, innerException)
    End Sub

    Public Shadows ReadOnly Property Type() As TransactedFileExceptionTypes
        Get
            Return CType([Enum].Parse(GetType(TransactedFileExceptionTypes), MyBase.Type), TransactedFileExceptionTypes)
        End Get
    End Property

    Public ReadOnly Property IsDestinationFileOffline() As Boolean
        Get
            Return Type = TransactedFileExceptionTypes.DestinationFileOffline
        End Get
    End Property

End Class
