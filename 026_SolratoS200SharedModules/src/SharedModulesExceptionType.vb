' Failure reasons for file copy operations and for a save-file dialog.
Option Strict On
Option Explicit On

Public Enum SharedModulesExceptionType
    FileCopyFailedToOverwrite
    FileCopyDestinationAlreadyExist
    FileCopySourceFileDoesNotExist
    FileCopyFailure
    SaveFileDialogError
End Enum
