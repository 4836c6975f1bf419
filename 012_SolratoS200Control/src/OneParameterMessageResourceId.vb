''' <summary>
''' Lists identifiers for query, validation and failure messages about methods, result files, scale
''' limits, preference paths, directories, files and printing. Values run implicitly from 0
''' (MethodQuerySaveFile) to 31 (FilePathToLong) in declaration order, so reordering or inserting
''' members changes every later value.
''' </summary>
Public Enum OneParameterMessageResourceId
	MethodQuerySaveFile
	MethodQuerySaveNew
	MethodQuerySaveResultFile
	ResultFileQuerySave
	ScaleMinValueIsNotANumber
	ScaleMaxValueIsNotANumber
	ScaleMinValueIsNotATime
	ScaleMaxValueIsNotATime
	ScaleMinGreaterOrEqualThanMax
	MethodSaveNameConflict
	RevertToSavedMethod
	MethodAlreadyOpen
	RevertToMethodInResultFile
       FailedToSaveExceptionAs
       InvalidCommandLineComPort
       FindReplaceAllReady
       VerifyPreferences_DirectoryDoesNotExist
       VerifyPreferences_FileDoesNotExist
       DeleteDirectoryQuery
       DeleteFileQuery
       DeleteFailure
       CannotSaveOutsideSpecifiedDirectory
       BackupDirectoryNotFound
       RevertToSavedResultFile
       QueryResetServiceReminder
       InvalidPrintCyclesRange
       FileOrFolderAlreadyExists_NewFile
       FileOrFolderAlreadyExists_NewFolder
       SecurityException_RenameFile
       SecurityException_RenameFolder
       FailedToManuallyExportData
       FilePathToLong
   End Enum
