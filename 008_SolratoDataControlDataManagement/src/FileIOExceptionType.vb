''' <summary>
''' Categories of file input and output failures, ranging from missing directories and locked files
''' to bad formats.
''' </summary>
Public Enum FileIOExceptionType
    DirectoryNotFound
    FileNotFound
    FileLocked
    UnauthorizedAccess
    StorageMediaFullOrDamaged
    StorageMediaWriteProtected
    DriveNotReady
    FailedToAccessDisk
    FailedToAccessFile
    BadResultFileFormat
    BadSolratoFileFormat
    BadFileType
    GenericBDEFailure
    FileTransactionError
End Enum
