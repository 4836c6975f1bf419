''' <summary>
''' This enumeration is used for the PublishedProcedures namespace
''' Don't add elements to the ActiveDirectoryManagementExceptionType enum that belong to the PublishedProcedures namespace.
''' </summary>
Public Enum PublishedProcedureManagementExceptionType

    ''' <summary>
    ''' Values count up from zero in declaration order, so inserting a member renumbers every member
    ''' after it.
    ''' </summary>
    ProcedureHasChanged

    ProcedureHasChanged_FileDoesNotExist

    HashKeyDoNoMatch

    NoFileNameSupplied

    UnsupportedTemplateFormat

    NoWriteAccess

    FileOpenError

End Enum
