' Looks up localized text by enum member: each GetString overload uses the member's name as the
' resource key in one shared resource manager. The one- and two-argument overloads then insert
' their arguments into that text with String.Format. The three enums split keys by how many
' arguments their text takes, so the compiler picks the matching overload.
Imports Solrato.Framework.TextTable

''' <summary>
''' String table for control module
''' </summary>
Public Module StringTable

#Region "NonMember Function"
    ''' <summary>
    ''' The key is the member's name, so renaming an enum member changes the key that is looked up,
    ''' and the resource entry must be renamed with it.
    ''' </summary>
    Public Function GetString(ByVal resourceId As StringResourceId) As String
        Return _resourceManager.GetString(resourceId.ToString)
    End Function

    Public Function GetString(ByVal resourceId As OneParameterStringResourceId, _
                              ByVal argument0 As Object) As String
        ' The argument fills placeholder {0}. String.Format throws FormatException if the stored
        ' text has stray braces or uses an index above 0.
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0)
    End Function

    Public Function GetString(ByVal resourceId As TwoParameterStringResourceId, _
                              ByVal argument0 As Object, _
                              ByVal argument1 As Object) As String
        ' Fills {0} and {1}; for example, text such as "{0} of {1}" with 3 and 7 gives "3 of 7".
        Return String.Format(_resourceManager.GetString(resourceId.ToString), argument0, argument1)
    End Function

#End Region

#Region " StringTable "

    ''' <summary>
    ''' Text for these members is returned unformatted, so any braces in it come back exactly as
    ''' stored.
    ''' </summary>
    Public Enum StringResourceId
        MethodSaveFilter
        MethodSaveAsTitle
        ResultFileSaveFilter
        ResultFileSaveAsTitle
        ResultFileSaveAsTitleBeforeRun
        FileOpenFilter
        FileOpenFilter_Service3
        FileOpenTitle
        ExceptionSaveFilter
        ExceptionSaveAsTitle
        None_NameOfNoRackSelected
        ToolOpenFilter
        ToolOpenTitle
        ChipSpotInfoFlowCellTag
        ChipSpotInfoSpotTag
        ReportPointParameterFc
        ReportPointParameterTime
        ReportPointParameterWindow
        ReportPointParameterAbsResp
        ReportPointParameterSd
        ReportPointParameterLRSd
        ReportPointParameterSlope
        ReportPointParameterRelResp
        ReportPointParameterBaseline
        ReportPointParameterId
        XAxisName
        YAxisName
        OverlayAxisName
        EnterExceptionDescription
        ToolsDialogBoxCaption
        ServiceToolsDialogBoxCaption
        CurrentRackTemperatureTag
        TemplateRackTemperatureTag
        ToolReminderBottomLine
        NA
        ToolbarButtonOpenTooltip
        ToolbarButtonSaveTooltip
        ToolbarButtonInsertChipTooltip
        ToolbarButtonEjectChipTooltip
        ToolbarButtonEjectRackTooltip
        ToolbarButtonReferenceLineTooltip
        ToolbarButtonAddReportPointTooltip
        ToolbarButtonManualRunTooltip
        ToolbarButtonRunWizardTooltip
        ToolbarButtonRunMethodTooltip
        ToolbarButtonRunPublishedTooltip
        ToolbarButtonHomeTooltip
        KeywordTableAllFlowcellsValue
        KeywordTableFlowcellHeader
        KeywordTableValueHeader
        TemplateSuffix
        UntitledFile
        DaysUnit
        WeeksUnit
        MonthsUnit

        PreferencesSelectImportProgramTitle
        PreferencesSelectPositionsImportProgramTitle
        ExecutableFilesFileFilter
        PreferencesImportProgram
        PreferencesImportPositionsProgram
        FilePropertiesBlank
        ModuleLbl
    End Enum

    ''' <summary>
    ''' Text for each member here is formatted with exactly one argument.
    ''' </summary>
    Public Enum OneParameterStringResourceId
        MethodDefaultFormName
        MethodPageHeader
        ReminderDay
        ReminderDays
        ReminderWeek
        ReminderWeeks
        ReminderMonth
        ReminderMonths
        KeywordTableKeywordHeader
    End Enum

    Public Enum TwoParameterStringResourceId
        MethodPageFooter
    End Enum

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' The declaring type, found by reflection on the current method, ties lookups to this module's
    ''' own type.
    ''' </summary>
    Private ReadOnly _resourceManager As New MyResourceManager(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

#End Region

End Module
