' Defines what an instrument-specific generator must supply to produce MDL text. Each MustOverride
' returns a StringBuilder holding one section of code: main start, APROG mode, flow and end, block
' code, and method finished. VerifyDetection reports through a StringBuilder against a highest
' data collection rate. The header note requires every returned text to end with vbCrLf, so
' sections stay on separate lines when joined. Option Strict On forbids implicit narrowing
' conversions in this file.
Option Strict On

Imports System.Text
Imports Solrato.MethodRun.Util

''' *************************************************************************************************/
''' <summary>
''' Abstract base class for implementing instrument specific MDL generation code.
''' </summary>
''' *************************************************************************************************/
Public MustInherit Class InstrumentSpecificGenerateMDLBase
    ' --- must be implemented by deriving classes ---
    ' --- ALL RETURNED TEXT SHOUL END WITH VBCRLF !!! ---
    Public MustOverride Function GenerateMainStartCode(ByVal methodSettingsItem As MethodSettings, _
                                                       ByVal runSettingsItem As RunSettings, _
                                                       ByVal variablefields As FieldDataContainer, _
                                                       ByVal variableValues As KeyValueList) As System.Text.StringBuilder

    ''' <summary>
    ''' Receives the data collection rate as an Integer together with a throughput flag; how these
    ''' map onto APROG mode text is left to the implementation.
    ''' </summary>
    Public MustOverride Function GenerateAprogModeCode(ByVal dataCollectionRateValue As Integer, _
            ByVal increasedSampleThroughput As Boolean) As System.Text.StringBuilder

    Public MustOverride Function GenerateAprogFlowCode(ByVal flowParameter As String) As System.Text.StringBuilder

    Public MustOverride Function GenerateAPROGEndCode() As System.Text.StringBuilder

    Public MustOverride Function GenerateMethodFinishedCode(ByVal methodSettingsItem As MethodSettings) As System.Text.StringBuilder

    ''' <summary>
    ''' The two GenerateBlockCode overloads differ only in their second argument: this one takes the
    ''' previous block's settings, so output can depend on the block before it.
    ''' </summary>
    Public MustOverride Function GenerateBlockCode(ByVal blockSettingsItem As BlockSettings, _
                                                   ByVal lastBlockSettingsItem As BlockSettings, _
                                                   ByVal variableFields As FieldDataContainer, _
                                                   ByVal variableValues As KeyValueList, _
                                                   ByVal cycleInstanceId As String) As System.Text.StringBuilder

    ''' <summary>
    ''' Overload that takes the enclosing method's settings instead of the previous block's.
    ''' </summary>
    Public MustOverride Function GenerateBlockCode(ByVal blockSettingsItem As BlockSettings, _
                                                   ByVal methodSettingsItem As MethodSettings, _
                                                   ByVal variablefields As FieldDataContainer, _
                                                   ByVal variableValues As KeyValueList, _
                                                   ByVal cycleInstanceId As String) As System.Text.StringBuilder

    ''' <summary>
    ''' The message builder belongs to the caller and may already hold text, so implementations
    ''' should append to it rather than replace it.
    ''' </summary>
    Public MustOverride Function VerifyDetection(ByVal message As System.Text.StringBuilder, _
                                                 ByVal highestDataCollectionRateValue As Integer) As Boolean

End Class
