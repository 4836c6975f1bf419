''' <summary>
''' Holds shared names and numbers for the result file: a compatibility class and version, prefixes
''' for storage names, and the stream names passed to storage calls. ResultFileInformation.Save uses
''' the file tag and notebook stream names when it writes to a storage handle.
''' </summary>
Module FileHandlingConstants
    Public Const COMPATIBILITY_CLASS As String = "Result File"
    Public Const COMPATIBILITY_VERSION As Integer = 12

    Public Const STORAGE_APPDATA = "AppData"
    Public Const STORAGE_CYCLE = "_Cycle "
    Public Const STORAGE_CURVE = "_Curve "
    Public Const STORAGE_WINDOW = "_Window "
    Public Const STORAGE_METHOD = "Method"

    Public Const STREAM_APPLICATIONINFO = "" & Chr(3) & "BIA application info"
    Public Const STREAM_COMPATIBILITYINFO = "" & Chr(3) & "BIA compability info"
    Public Const STREAM_EVENTLOG = "EventLog"
    Public Const STREAM_METHOD = "Method"
    Public Const STREAM_PROPERTIES = "Properties"
    Public Const STREAM_KEYWORDS = "" & Chr(3) & "Keywords"
    Public Const STREAM_RPOINTS = "" & Chr(3) & "RPoints"
    Public Const STREAM_APOINTS = "" & Chr(3) & "APoints"
    Public Const STREAM_NOTEBOOK = "Notebook"
    ''' <summary>
    ''' ResultFileInformation.Save always writes this stream, even with no tags, as newline-joined
    ''' tag values, but writes the notebook stream only when its text is non-empty.
    ''' </summary>
    Public Const STREAM_FILETAG = "FileTag"
    Public Const STREAM_ENVIRONMENT = "Environment"

    Public Const STREAM_KEYWORDINDEX = "Keyword Index"
    Public Const STREAM_RPOINT_TABLE = "RPoint Table"
    Public Const STREAM_APOINT_TABLE = "APoint Table"

    Public Const STREAM_ATTRIBUTES = "" & Chr(3) & "Attributes"
    Public Const STREAM_CHIP = "Chip"

End Module
