Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports System.Reflection
Imports System.Resources
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Framework
''' <summary>
''' Shared fields, layout constants, definition-file keys and the label-sizing helper for the
''' driver.
''' </summary>
Friend Module [Global]

#Region "SIU Use"
    ' Set by the main part of the application.
    ' This object will be initialized with the wizard definition ini-file
    Public wizardService_gb As WizardService
    Public wizardDefinition_gb As WizardDefinition
    Public mdlMethod_gb As MDLMethod
    ' Set at start of this driver. Must be same as module id in ToolDriverController
    Public Const ToolDriverModuleId As Integer = 240
    Public Const ExitCodeFormNotFound As Integer = 1
    ' If set to true and aborting the method an record will be created for all uncompleted cycles.
    Public bPrintAbort_gb As Boolean
    ' If True the current station will be set to abort.
    Public bDoAbort_gb As Boolean
    Public MyTool_gb As ToolCls

#End Region


#Region "Kinject Use"

    Public bTimer_gb As Boolean
    Public szTimerMsg_gb As String
#End Region


#Region "Windows help constants"
	''' <summary>
	''' Command values for the wCommand argument of WinHelp.
	''' </summary>
	Public Const HELP_CONTEXT As Short = &H1S
	Public Const HELP_QUIT As Short = &H2S
#End Region

#Region "Form measurement constants"
	''' <summary>
	''' Each size exists in char units and in pixels, so change both together. They do not share one
	''' fixed factor: 555 / 37 = 15, but 1035 / 75 = 13.8.
	''' </summary>
	Public Const BTNS_PNL_HEIGHT As Integer = 555	 ' Buttons panel height - char unit
	Public Const BTNS_PNL_HEIGHT_PX As Integer = 37	 ' Buttons panel height - pixel unit
	Public Const BTN_WIDTH As Integer = 1035		 ' Button width - char unit
	Public Const BTN_WIDTH_PX As Integer = 75		 ' Button width - pixel unit
	Public Const BTN_HEIGHT As Integer = 315		 ' Button height - char unit
	Public Const BTN_HEIGHT_PX As Integer = 23		 ' Button height - pixel unit
	Public Const CBLB_HEIGHT As Integer = 220		 ' Checkbox list box height - char unit
	Public Const CBLB_HEIGHT_PX As Integer = 15		 ' Checkbox list box height - pixel unit
	Public Const OPTLB_HEIGHT As Integer = 190		 ' Option button list box height - char unit
	Public Const OPTLB_HEIGHT_PX As Integer = 13	 ' Option button list box height - pixel unit
	Public Const HELP_LBL_HEIGHT As Integer = 500	 ' Help list box height - char unit
	Public Const HELP_LBL_HEIGHT_PX As Integer = 33	 ' Help list box height - pixel unit
	''' <summary>
	''' Only a char-unit value exists for the title height.
	''' </summary>
	Public Const TITLE_HEIGHT As Integer = 405		 ' Title label - char unit
	Public Const FORM_MIN_HEIGHT As Integer = 2400	 ' Minimum height for the form - char unit
	Public Const FORM_MIN_HEIGHT_PX As Integer = 160 ' Minimum height for the form - pixel unit
	Public Const MARG_TO_FORM_SIDE As Integer = 120	 ' To form margin, right or left - char unit
	Public Const MARG_TO_FORM_SIDE_PX As Integer = 8 ' To form margin, right or left - pixel unit
	Public Const MARG_TO_FORM_UP As Integer = 240	 ' To form margin, top - char unit
	Public Const MARG_TO_FORM_UP_PX As Integer = 16	 ' To form margin, top - pixel unit
	Public Const MARG_HELP_BTN_TO_PNL_UP As Integer = 120		' Margin between help and buttons panel - char unit
	Public Const MARG_HELP_BTN_TO_PNL_UP_PX As Integer = 8		' Margin between help and buttons panel - pixel unit
	Public Const MARG_BTN_TO_BTN As Integer = 105				' Margin between button and second button - char unit
	Public Const MARG_BTN_TO_BTN_PX As Integer = 7				' Margin between button and second button - pixel unit
	Public Const MARG_CTRL_TO_CTRL_UP As Integer = 100			' Margin between two controls belonging to the same pannel on top of each other - char unit
	Public Const MARG_CTRL_TO_CTRL_UP_PX As Integer = 7			' Margin between two controls belonging to the same pannel on top of each other - pixel unit
#End Region

#Region "Ini file keys"


	' Sections
	Public Const SECT_HEADER As String = "Header"
	Public Const SECT_CONFIG As String = "Config"
	Public Const SECT_DLG_SEQ As String = "DlgSeq"
	Public Const SECT_CB As String = ":CheckBox"
	Public Const SECT_OPT As String = ":Option"
	Public Const SECT_VAR As String = "Var"

	' All sections
	Public Const KEY_DEBUG As String = "Debug"
	' Inclusion of ":Main" is needs since the substrings needs to be distinguished from other 
	Public Const KEY_NAME As String = "Name"

	' SECT_HEADER keys
	Public Const KEY_DLG_SEQ_COUNT As String = "DlgSeqCount"
	Public Const KEY_HELP_FILE As String = "HelpFile"
	Public Const KEY_SYS_PREP As String = "SysPrepUsed"
	Public Const KEY_RACK As String = "RackUsed"
	Public Const KEY_RACKREAG As String = "RackReag"
	Public Const KEY_RACKMICRO As String = "RackMicro"
	Public Const KEY_RESULT_REPORT_FILE As String = "DefinitionFile"
	Public Const KEY_NEXT_SEQ As String = "NextSeq"
	Public Const KEY_EXP As String = "ExpName"
	Public Const KEY_VAR_EXP As String = "DownloadExpName"
	Public Const KEY_FIRST_EXP As String = "FirstExpName"
	Public Const KEY_LAST_EXP As String = "LastExpName"

	' SECT_DlgSeq keys
	Public Const KEY_TITLE As String = "Title"
	Public Const KEY_HELP_TEXT As String = "HelpText"
	Public Const KEY_HELP_ID As String = "HelpId"
	Public Const KEY_NO_COMBOS As String = "CheckBoxCount"
	Public Const KEY_NO_OPTIONS As String = "OptionCount"
	Public Const KEY_TYPE As String = "Type"
	Public Const KEY_NO_TEXT As String = "TextCount"
	Public Const KEY_TEXT As String = "Text"
	Public Const KEY_WIDTH As String = "Width"
	Public Const KEY_HEIGHT As String = "Height"
	Public Const KEY_DEFAULT As String = "Default"
	Public Const KEY_TAB_NAME As String = "TabName"
	Public Const KEY_DOWNLOAD As String = "Download"
	Public Const KEY_AUTO_DOWNLOAD As String = "AutoDownload"
	Public Const KEY_VAR_OK As String = "Ok"
	Public Const KEY_CLOSE_FILES As String = "CloseFilesOnStart"
	''' <summary>
	''' Must stay equal to the "Time" key literal used in ExperimentCol.
	''' </summary>
	Public Const KEY_TIME As String = "Time"
	Public Const KEY_DISABLE_CLOSE As String = "DisableClose"
	Public Const KEY_RESULT_SECTION_KEY As String = "ResultSectionName"


	' SECT_DlgSeq (ControlInfo) keys
	Public Const KEY_MAIN_PART As String = ":Main"
	''' <summary>
	''' Must stay equal to the ":Time" literal that ExperimentCol joins to an experiment name.
	''' </summary>
	Public Const KEY_TIME_PART As String = ":Time"
	Public Const KEY_DEF_PART As String = ":Def"

	' CheckBox keys
	Public Const KEY_ALLOW_START_WITHOUT_CHIP As String = "AllowStartWithoutChip"
	Public Const KEY_REQUIRED_CHIP_ID As String = "RequiredChipId"
	Public Const KEY_EMPTY_FLOWCELL_BEFORE_UNDOCK As String = "EmptyFlowCellBeforeUndock"

	' Backup keys
	Public Const BKEY_RESULTS As String = "Results"
	Public Const BKEY_RESULTS_COUNT As String = "ResultsCount"
	Public Const BKEY_RESULT_SECT As String = "ResultsSection"
	Public Const BKEY_RESULT_TITLE As String = "ResultsTitle"
	Public Const BKEY_RESULT_TAB As String = "ResultsTab"
	Public Const BKEY_RESULT_WIDTH As String = "Width"
	Public Const BKEY_RESULT_HEIGHT As String = "Height"

	''' <summary>
	''' Declared without Unicode or Auto, so strings reach the ANSI entry point WinHelpA as ANSI
	''' text.
	''' </summary>
	Public Declare Function WinHelp Lib "user32" Alias "WinHelpA" (ByVal hWnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer
#End Region

#Region "Constants for time manipulation"
	Public Const TIME_REF As String = "01/01/02 13:00"
#End Region

#Region "Custom methods"

	Public Const CUSTOM_CMD_START As String = "Start"
	Public Const CUSTOM_CMD_STOP As String = "Stop"
	Public Const CUSTOM_CMD_TIMER_ENABLED As String = "TimerEnabled"
	Public Const CUSTOM_CMD_TIMER_DISABLED As String = "TimerDisabled"
	Public Const CUSTOM_CMD_EJECTCHIP As String = "EjectChip"
	Public Const CUSTOM_CMD_INSERTCHIP As String = "InsertChip"

#End Region

#Region "print id's"
	Public Const PRID_RESULT As String = "PrintResults"
	Public Const PAGE_BREAK As String = "#PAGE_BREAK"
#End Region

#Region "Help Functions"

    '----------------------------------------------------------------------
    ' Function resized the label dynamicaly according to text length. The
    ' function should be used when the label Text or Font properties are 
    ' changed. 
    '
    ' Arguments:    label - label control.
    '               maxWidth - maximum width
    '
    ' Returns:      Nothing
    '
    ' Modification history:
    '
    ' Date     Reason
    ' 18/11/08 Initial release.
    '----------------------------------------------------------------------
    Public Sub AdjustLabelSize(ByVal label As System.Windows.Forms.Label, ByVal maxWidth As Integer)

        ' Only this local copy is changed below. label.Text keeps its original line endings.
        Dim text As String = label.Text

        Dim stringFormat As New System.Drawing.StringFormat()

        Dim heightMargin As Integer
        Dim widthMargin As Integer

        ' Padding.All is -1 when the four sides differ, and the per-side sums are used then. With
        ' Margin.All = 3 both margins are 6.
        If label.Margin.All >= 0 Then
            heightMargin = label.Margin.All * 2
            widthMargin = label.Margin.All * 2
        Else
            heightMargin = label.Margin.Vertical
            widthMargin = label.Margin.Horizontal
        End If

        text = text.Replace(Chr(13) & Chr(10), Chr(10))


        ' DO NOT USE System.Windows.Forms.Label.PreferredHeigth and System.Windows.Forms.Label.PreferredWidth
        ' calculation is based on the attribute AutoSize. If this attribute does not have a value of true 
        ' PreferredHeigth and PreferredWidth return the current height and width.
        Dim graphics As System.Drawing.Graphics = label.CreateGraphics

        ' The text is measured right to left when the label draws it that way.
        If label.RightToLeft = RightToLeft.Yes Then
            stringFormat.FormatFlags = stringFormat.FormatFlags Or StringFormatFlags.DirectionRightToLeft
        End If
        ' maxWidth caps the layout width, so longer text wraps and the height grows instead.
        Dim sizeF As SizeF = graphics.MeasureString(text, label.Font, maxWidth, stringFormat)

        ' Release previously allocated graphics from memory.
        graphics.Dispose()
        stringFormat.Dispose()

        ' AutoSize must be off first, or the label sizes itself and the Size set below does not
        ' hold. Width is the rounded-up measured width plus margins. Height is the rounded-up
        ' measured height plus margins, times 1.05 and rounded by CInt. Example: 100.2 x 30.4 with
        ' margins of 6 gives 101 + 6 = 107 wide, and (31 + 6) x 1.05 = 38.85, so 39 high.
        label.AutoSize = False                          ' !!!

        ' Increase the size by 5% for the best fit
        label.Size = New Size(CInt(Math.Ceiling(sizeF.Width)) + widthMargin, CInt(Convert.ToDouble(Math.Ceiling(CType(CInt(Math.Ceiling(sizeF.Height)) + heightMargin, Decimal))) * 1.05))

    End Sub

#End Region


End Module
