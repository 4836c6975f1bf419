' Holds the keywords, option flags and buffer letters shared by the method parsing classes, plus
' one mutable module-level field that holds the current buffer.
Option Strict On
Option Explicit On 

Namespace MethodParsing
    Public Module MDLConstants

        'Section indentifiers
        Friend Const _IDENTIFIER_APROG As String = "DEFINE APROG"
        Friend Const _IDENTIFIER_SPROG As String = "DEFINE SPROG"
        Friend Const _IDENTIFIER_LOOP As String = "DEFINE LOOP"
        Friend Const _IDENTIFIER_END As String = "END"
        Friend Const _IDENTIFIER_MAIN As String = "MAIN"
        Friend Const _IDENTIFIER_REMARK As String = "!"
        Friend Const _IDENTIFIER_DEFINE As String = "DEFINE"
        ''' <summary>
        ''' Continuation marker: a line whose trimmed start is this marker is appended to the line
        ''' before it.
        ''' </summary>
        Friend Const _IDENTIFIER_ROW_EXTENSION As String = "..."

        Friend Const _IDENTIFIER_PARAMETER As String = "PARAM"
        ''' <summary>
        ''' Marks parameter names on a PARAM line; the prefix is removed before the name is stored.
        ''' </summary>
        Friend Const _IDENTIFIER_PARAMETER_PREFIX As String = "%"
        Friend Const _IDENTIFIER_REFERENCE_POINT As String = "*"

        'Call identifiers
        Friend Const _CALL_APROG As String = "APROG"
        Friend Const _CALL_SPROG As String = "SPROG"
        Friend Const _CALL_LOOP As String = "LOOP"
        Friend Const _CALL_CUSTCMD As String = "CUSTCMD"

        'Commmand identifiers
        Friend Const _COMMAND_FLOW As String = "FLOW"
        Friend Const _COMMAND_REPORTPOINT As String = "RPOINT"
        Friend Const _COMMAND_REPORTPOINT_OFFSET As String = "RPOFS"
        ''' <summary>
        ''' Searched for in the upper-cased RPOINT line, so a lowercase -w matches too.
        ''' </summary>
        Friend Const _COMMAND_REPORTPOINT_CUSTOM_WINDOW As String = "-W"
        Friend Const _COMMAND_CUSTOMCOMMAND As String = "CUSTCMD"
        Friend Const _COMMAND_KEYWORD As String = "KEYWORD"
        Friend Const _COMMAND_CAPTION As String = "CAPTION"
        Friend Const _COMMAND_INJECTID As String = "INJECTID"
        Friend Const _COMMAND_MODE As String = "MODE"

        'Flag for mode
        Friend Const _FLAG_NOTIMING As String = "-NT"

        ' Command string for the CHANGE2PALETTE->
        Public Const CHANGE_PALETTE_COMMAND As String = "Filetag CHANGE2PALETTE->"
        Public Const IDENTIFIER_CHANGE_PALETTE As String = "CHANGE2PALETTE->"

        'Buffer constants
        Friend Const _BUFFER As String = "BUFFER"
        ''' <summary>
        ''' Buffer letters A to D. A is also the starting value of the module-level current-buffer
        ''' field below, which BUFFER commands change and which keeps its value across all later
        ''' calculations.
        ''' </summary>
        Public Const BUFFER_A As String = "A"
        Public Const BUFFER_B As String = "B"
        Public Const BUFFER_C As String = "C"
        Public Const BUFFER_D As String = "D"

        ' The buffer used for the last BUFFER command
        ' It starts with A because it is the default "global" buffer
        Friend _globalUsedBuffer As String = BUFFER_A
    End Module
End Namespace
