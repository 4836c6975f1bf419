' Turns one section of the wizard definition INI file into a single wizard step: which kind of
' dialog it is, its text, its buttons and the experiments it contributes to the method. Init must
' run first, because it records the section name and type that every later call reads. GetFrm then
' configures one of the shared DefInstance forms and hands it this object through DlgData, so the
' form's handlers call back into the list and help methods here. On Next, VerifyAndBuild or
' BuildVarExp turn INI sections into sub-methods of the global mdlMethod_gb and register them with
' MyTool_gb. Errors are shown through ControlSoftware.ShowExceptionMessage rather than passed to
' the caller, so callers only see a failure value.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Text
Imports Solrato.IO
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.S200.Control.ApplicationManagement.ToolResult.Result
Imports CollectSet = Solrato.S200.Control.ApplicationManagement.ToolResult.CollectionSet
Imports Solrato.Text.RTFReportGenerator
Imports BWToolDriver.Resources
Imports MicrosoftVB = Microsoft.VisualBasic


Friend Class DlgCls
    Public szTitle As String 'displayed in the window title bar, if "" then default to Tool Name
    ''' <summary>
    ''' Init builds this from keys Text1..TextN joined with line feeds. It is required for every
    ''' type except Result, and GetFrm puts it in the form's base label.
    ''' </summary>
    Public szText As String
    ''' <summary>
    ''' Init resolves this against the wizard definition file's folder. BuildVarExp uses it as the
    ''' BatchEvaluator definition.
    ''' </summary>
    Public szReportDefFile As String 'Result dialog
    Public szTabName As String 'Result dialog

    ''' <summary>
    ''' Init returns eNone whenever it fails. The members after eText count up from 0, so eCombo is
    ''' 1; it stands for the CHECKBOXLIST type.
    ''' </summary>
    Public Enum eDlgType
        eNone = -1
        eText = 0
        eCombo
        eOption
        eRun
        eResult
        ePowerOn
        ePowerOff
        eDownload
    End Enum

    ''' <summary>
    ''' On a new instance this is 0, which is eText, not eNone, until Init assigns it.
    ''' </summary>
    Public eType As eDlgType

    ''' <summary>
    ''' Read with a default of 6000 each; nothing in this class reads them afterwards.
    ''' </summary>
    Public lWidth As Integer
    Public lHeight As Integer

    Public CBList As CBListCls
    Public OptList As OptListCls

    ''' <summary>
    ''' Not set by this class; GetFrm reads it together with bEnd, and bStart wins when both are
    ''' set.
    ''' </summary>
    Public bStart As Boolean 'changes Next button caption to "Start"
    Public bRackUsed As Boolean 'only used on run dialog, to show prepack info on dialog
    Public szRackReag As String 'only used on run dialog, to show rack reagent ids on dialog
    Public szRackMicro As String 'only used on run dialog, to show rack microfluidics ids on dialog
    Public bSysPrepUsed As Boolean
    Public bBack As Boolean 'enable Back button
    Public bEnd As Boolean 'disable Next button
    Public bClose As Boolean 'enable/diable Close System button

    Public bDownloadVars As Boolean 'read and dowload variables from Result file

    Public bAutoDownload As Boolean 'automatically send variables to Service Console

    Public bVarsOk As Boolean
    Public bVarsLoaded As Boolean
    ''' <summary>
    ''' These three are only read from RUN sections. EmptyFlowCellBeforeUndock defaults to True, and
    ''' a missing RequiredChipId leaves Nothing.
    ''' </summary>
    Public bAllowStartWithoutChip As Boolean
    Public bEmptyFlowCellBeforeUndock As Boolean
    Public sRequiredChipId As String

    ''' <summary>
    ''' VerifyAndBuild and BuildVarExp read further keys from this section, so Init must have stored
    ''' it first.
    ''' </summary>
    Private szSectName_lc As String 'lc=local variables
    ''' <summary>
    ''' A value of 0 (the default when HelpId is absent) hides the help button; see
    ''' IsHelpButtonVisible.
    ''' </summary>
    Private lHelpId_lc As Integer


    ''' <summary>
    ''' Returns the dialog type, or eNone if the type is unknown, a list fails to load, text is
    ''' missing or any exception occurs. The return value is set to eNone first, so every early exit
    ''' and the Catch path report eNone.
    ''' </summary>
    Public Function Init(ByVal szSectionName As String, ByVal bBackEnabled As Boolean) As eDlgType
        Try
            Init = eDlgType.eNone
            Dim lCount, lIdx As Integer
            Dim szStr As String
            Dim szDefFile As String
            Dim IniFile As IniFile = wizardDefinition_gb.IniFile

            With IniFile

                szSectName_lc = szSectionName
                szTitle = .GetString(szSectName_lc, "Title")
                lHelpId_lc = .GetInteger(szSectName_lc, "HelpId", 0)
                lWidth = .GetInteger(szSectName_lc, "Width", 6000)
                lHeight = .GetInteger(szSectName_lc, "Height", 6000)
                ' The INI key disables Close, so it is inverted: DisableClose=True gives
                ' bClose=False.
                bClose = Not .GetBoolean(szSectName_lc, "DisableClose", False)

                szStr = .GetString(szSectName_lc, "Type")
                ' Type names are upper-cased, so "Text", "text" and "TEXT" all match.
                Select Case MicrosoftVB.UCase(szStr)
                    Case "TEXT"
                        eType = eDlgType.eText
                    Case "CHECKBOXLIST"
                        eType = eDlgType.eCombo
                        CBList = New CBListCls
                        ' eType is already eCombo here, but Init still returns eNone if the list
                        ' cannot load.
                        If Not CBList.Init(szSectName_lc) Then
                            Exit Function
                        End If
                    Case "OPTIONLIST"
                        eType = eDlgType.eOption
                        OptList = New OptListCls
                        If Not OptList.Init(szSectName_lc) Then
                            Exit Function
                        End If
                    Case "POWERON"
                        eType = eDlgType.ePowerOn
                    Case "POWEROFF"
                        eType = eDlgType.ePowerOff
                    Case "RUN"
                        eType = eDlgType.eRun
                        bSysPrepUsed = .GetBoolean(szSectName_lc, "SysPrepUsed", False)
                        bRackUsed = .GetBoolean(szSectName_lc, "RackUsed", False)
                        szRackReag = .GetString(szSectName_lc, "RackReag")
                        szRackMicro = .GetString(szSectName_lc, "RackMicro")
                        bAllowStartWithoutChip = .GetBoolean(szSectName_lc, "AllowStartWithoutChip", False)
                        sRequiredChipId = .GetString(szSectName_lc, "RequiredChipId", Nothing)
                        bEmptyFlowCellBeforeUndock = .GetBoolean(szSectName_lc, "EmptyFlowCellBeforeUndock", True)
                    Case "DOWNLOAD"
                        eType = eDlgType.eDownload
                        bSysPrepUsed = False
                        bRackUsed = False
                    Case "RESULT"
                        eType = eDlgType.eResult
                        szTabName = .GetString(szSectName_lc, "TabName")
                        szReportDefFile = .GetString(szSectName_lc, "DefinitionFile")
                        ' An empty DefinitionFile throws, and the Catch below turns that into a
                        ' message and an eNone result.
                        If szReportDefFile = "" Then
                            Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolUnknownResultReportDefinitionFile)
                        Else
                            Dim szWizDefFileDir As String = IO.Path.GetDirectoryName(wizardDefinition_gb.FileName)
                            ' Backslashes become the platform separator before combining. For
                            ' example, "reports\r.def" beside a wizard file in /w gives
                            ' /w/reports/r.def on a system using "/".
                            szReportDefFile = IO.Path.Combine(szWizDefFileDir, szReportDefFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
                        End If

                        bDownloadVars = .GetBoolean(szSectName_lc, "Download", False)
                        bAutoDownload = .GetBoolean(szSectName_lc, "AutoDownload", False)
                    Case Else
                        ' An unrecognised Type shows a message with the raw string and returns
                        ' eNone.
                        MessageBox(OneParameterMessageResourceId.LoadFailureBadDialog, szStr, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Function
                End Select

                ' Result dialogs carry no text; every other type must have TextCount of at least
                ' 1.
                If eType <> eDlgType.eResult AndAlso eType <> eDlgType.eNone Then
                    lCount = .GetInteger(szSectName_lc, "TextCount", 0)
                    If lCount <= 0 Then
                        Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolDialogTextMissing)
                    Else
                        ' For example, TextCount=2 with Text1="Hello" and Text2="World" gives
                        ' "Hello" & LF & "World". Trim removes spaces only, so line feeds between
                        ' empty lines remain.
                        szText = .GetString(szSectName_lc, "Text" & 1)
                        For lIdx = 2 To lCount
                            szText = szText & Chr(10) & .GetString(szSectName_lc, "Text" & lIdx)
                        Next
                        szText = Trim(szText)
                        If szText = "" Then
                            Throw New ToolDriverException(ToolDriverExceptionType.FailedToLoadToolDialogTextMissing)
                        End If
                    End If
                End If
            End With 'IniFile

            ' Reached only on success, so a failed Init leaves bBack unchanged.
            bBack = bBackEnabled
            Init = eType
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Only checkbox lists take part; for any other type the function keeps its default result,
    ''' False.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean
        Try
            If eType = eDlgType.eCombo Then
                BagIO = CBList.BagIO(direction)
            End If
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns a shared form instance set up for this step, or Nothing for eNone or on an
    ''' exception. Run and Download share TimerDlg, and PowerOn and PowerOff share PowerDlg.
    ''' </summary>
    Public Function GetFrm() As TooldriverBaseForm
        Try

            Dim BaseDialog As TooldriverBaseForm

            Select Case eType
                Case eDlgType.eText
                    BaseDialog = TextDlg.DefInstance
                Case eDlgType.eCombo
                    ' The list is filled before Next is evaluated: Next is enabled only while at
                    ' least one box is checked.
                    CBList.FillLb(ComboDlg.DefInstance.CBLst)
                    ComboDlg.DefInstance.NextBtn.Enabled = CBList.CheckCount > 0
                    BaseDialog = ComboDlg.DefInstance
                Case eDlgType.eOption
                    OptList.FillLb(OptionDlg.DefInstance.OptLst)
                    ' The help label starts with the currently selected option's help text.
                    OptionDlg.DefInstance.HelpLbl.Text = OptList.SelectedItem.szHelpText
                    BaseDialog = OptionDlg.DefInstance
                Case eDlgType.eRun
                    BaseDialog = TimerDlg.DefInstance

                Case eDlgType.eDownload
                    BaseDialog = TimerDlg.DefInstance
                Case eDlgType.eResult
                    BaseDialog = ResultDlg.DefInstance
                Case eDlgType.ePowerOn
                    BaseDialog = PowerDlg.DefInstance
                Case eDlgType.ePowerOff
                    BaseDialog = PowerDlg.DefInstance
                Case Else
                    Return Nothing
            End Select

            If szTitle = "" Then
                BaseDialog.Text = MyTool_gb.Name
            Else
                BaseDialog.Text = szTitle
            End If

            ' Result dialogs never load szText, so their label is left alone.
            If eType <> eDlgType.eResult Then
                BaseDialog.BaseTextLabel.Text = szText
            End If
            ' Run and Download dialogs keep whatever button state TimerDlg sets; for the others,
            ' navigation is set here on each call.
            If eType <> eDlgType.eRun And eType <> eDlgType.eDownload Then
                BaseDialog.BaseBackButton.Enabled = bBack
                BaseDialog.BaseCloseButton.Enabled = bClose
                BaseDialog.BaseHelpButton.Visible = IsHelpButtonVisible()
                ' "Start" always enables Next; otherwise Next is enabled unless bEnd is set.
                If bStart Then
                    BaseDialog.BaseNextButton.Text = GetString(StringResourceId.StartButton)
                    BaseDialog.BaseNextButton.Enabled = True
                Else
                    BaseDialog.BaseNextButton.Text = GetString(StringResourceId.NextButton)
                    BaseDialog.BaseNextButton.Enabled = Not bEnd
                End If
            End If

            ' Gives the form a back-reference so its event handlers reach this step's data.
            BaseDialog.DlgData = Me

            Return BaseDialog

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 for every type except option lists, which return the selected item's lNextSeq; 0
    ''' is also the result after an exception.
    ''' </summary>
    Public Function NextSeq() As Integer
        Try

            NextSeq = 0
            If eType = eDlgType.eOption Then
                NextSeq = OptList.SelectedItem.lNextSeq
            End If

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when every required sub-method builds. A build failure throws
    ''' MethodBuildFailure, which the Catch shows before returning False.
    ''' </summary>
    Public Function VerifyAndBuild() As Boolean
        Try

            Dim IniFile As IniFile = wizardDefinition_gb.IniFile
            Dim szExpName As String
            Dim item As CBCls = Nothing
            Dim colExp As MicrosoftVB.Collection = New MicrosoftVB.Collection

            VerifyAndBuild = False

            Select Case eType

                Case eDlgType.eText

                    szExpName = IniFile.GetString(szSectName_lc, "ExpName")
                    If szExpName <> "" Then
                        If Not BuildExp(szExpName) Then
                            Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                        End If
                        ' True registers the experiment as enabled in the tool.
                        MyTool_gb.AddExperiment(szExpName, True)
                    End If

                ' Sub-methods are built in a fixed order: FirstExpName, then each list item in
                ' list order, then LastExpName.
                Case eDlgType.eCombo

                    szExpName = IniFile.GetString(szSectName_lc, "FirstExpName")
                    If szExpName <> "" Then
                        If Not BuildExp(szExpName) Then
                            Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                        End If
                        MyTool_gb.AddExperiment(szExpName, True)
                    End If
                    For Each item In CBList
                        ' A checked item with a value is built and enabled. An unchecked one has
                        ' any earlier sub-method of that name removed and is registered as
                        ' disabled, so clearing a box on a later pass undoes an earlier build.
                        ' Items with an empty value are skipped either way.
                        If item.bChecked And item.szValue <> "" Then
                            If Not BuildExp(item.szValue) Then
                                Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                            End If
                            MyTool_gb.AddExperiment(item.szValue, True)
                        Else
                            If item.szValue <> "" Then
                                If mdlMethod_gb.ContainsSubMethod(item.szValue) Then
                                    mdlMethod_gb.RemoveSubMethod(item.szValue)
                                End If
                                MyTool_gb.AddExperiment(item.szValue, False)
                            End If
                        End If
                    Next
                    szExpName = IniFile.GetString(szSectName_lc, "LastExpName")
                    If szExpName <> "" Then
                        If Not BuildExp(szExpName) Then
                            Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                        End If
                        MyTool_gb.AddExperiment(szExpName, True)
                    End If

                Case eDlgType.eOption

                    szExpName = IniFile.GetString(szSectName_lc, "ExpName")
                    If szExpName <> "" Then
                        If Not BuildExp(szExpName) Then
                            Console.WriteLine(szExpName & " is checked adding submethod")
                            Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                        End If
                        MyTool_gb.AddExperiment(szExpName, True)
                    End If

                Case eDlgType.eRun

                    szExpName = IniFile.GetString(szSectName_lc, "ExpName")
                    If szExpName <> "" Then
                        If Not BuildExp(szExpName) Then
                            Throw New ToolDriverException(ToolDriverExceptionType.MethodBuildFailure)
                        End If
                        MyTool_gb.AddExperiment(szExpName, True)
                    End If

                Case eDlgType.eDownload

                    'nothing to do
                Case eDlgType.eResult
                    'nothing to do
                Case eDlgType.ePowerOn
                    'nothing to do
                Case eDlgType.ePowerOff
                    'nothing to do
                Case Else
                    ' Reached for eNone, i.e. when Init did not succeed.
                    Throw New ToolDriverException(ToolDriverExceptionType.UnknownDialog)
            End Select

            VerifyAndBuild = True

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Any existing sub-method with this name is removed first, so a rebuild replaces it rather
    ''' than adding a second copy. Both "&lt;name&gt;:Def" and "&lt;name&gt;:Main" sections must
    ''' exist; otherwise a message is shown and False returned.
    ''' </summary>
    Private Function BuildExp(ByVal szExpName As String) As Boolean
        Try

            Dim szMainSect As String
            Dim szDefSect As String

            BuildExp = False
            If mdlMethod_gb.ContainsSubMethod(szExpName) Then
                mdlMethod_gb.RemoveSubMethod(szExpName)
            End If
            szDefSect = wizardDefinition_gb.IniFile.GetSection(szExpName & ":Def")
            If szDefSect Is Nothing Then
                MessageBox(TwoParameterMessageResourceId.MissingSectionInIniFile, szExpName & ":Def", wizardDefinition_gb.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            szMainSect = wizardDefinition_gb.IniFile.GetSection(szExpName & ":Main")
            If szMainSect Is Nothing Then
                MessageBox(TwoParameterMessageResourceId.MissingSectionInIniFile, szExpName & ":Main", wizardDefinition_gb.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            ' For name "Prime" and main text "A" & LF, this gives "FILETAGCMD Start Prime" & LF &
            ' "A" & LF & "FILETAGCMD Stop Prime". No line feed is added before the Stop line, so
            ' the section's own trailing line feed is what separates it.
            szMainSect = "FILETAGCMD Start " & szExpName & vbLf & szMainSect & "FILETAGCMD Stop " & szExpName
            Dim subMethod As MDLSubMethod = mdlMethod_gb.CreateSubMethod(szExpName, szMainSect, szDefSect)
            ' Variables are substituted right after creation, using whatever values the sub-method
            ' already holds.
            subMethod.SubstituteVariables()

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Runs the report definition over a copy of the current result file. It then builds the
    ''' DownloadExpName sub-method with each evaluated result, other than "Ok", added as a variable
    ''' before substitution. It returns False if DownloadExpName is empty, a section is missing or
    ''' anything throws.
    ''' </summary>
    Public Function BuildVarExp() As Boolean
        Dim IniFile As IniFile = wizardDefinition_gb.IniFile

        Dim szDefSect As String
        Dim szMainSect As String
        Dim subMethod As MDLSubMethod
        Dim batchEval As BatchEvaluator
        Dim TempResultFile As TempFile = New TempFile("td~")
        Dim ResultFileCopy As ResultFile

        Try
            ' Overwrites any existing temp file, so the evaluator reads a snapshot rather than the
            ' live result file.
            System.IO.File.Copy(ControlSoftware.GetResultFile().FileName, TempResultFile.TempFileName, True)
            ResultFileCopy = New ResultFile(TempResultFile.TempFileName, ControlSoftware.GetResultFile().FileName)

            batchEval = New BatchEvaluator(szReportDefFile, ResultFileCopy)
            batchEval.Run()

            Dim szExpName As String = IniFile.GetString(szSectName_lc, "DownloadExpName")
            ' The evaluation above has already run even when no download experiment is named.
            If szExpName = "" Then
                Return False
            End If
            If mdlMethod_gb.ContainsSubMethod(szExpName) Then
                mdlMethod_gb.RemoveSubMethod(szExpName)
            End If
            szDefSect = IniFile.GetSection(szExpName & ":Def")
            If szDefSect Is Nothing Then
                MessageBox(TwoParameterMessageResourceId.MissingSectionInIniFile, szExpName & ":Def", IniFile.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            szMainSect = wizardDefinition_gb.IniFile.GetSection(szExpName & ":Main")
            If szMainSect Is Nothing Then
                MessageBox(TwoParameterMessageResourceId.MissingSectionInIniFile, szExpName & ":Main", IniFile.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            szMainSect = "FILETAGCMD Start " & szExpName & vbLf & szMainSect & "FILETAGCMD Stop " & szExpName
            subMethod = mdlMethod_gb.CreateSubMethod(szExpName, szMainSect, szDefSect)
            For Each result As ResultItem In batchEval.Results.SubItems
                ' The comparison ignores case, so "Ok", "OK" and "ok" are all left out.
                If String.Compare(result.Name, "Ok", True) <> 0 Then
                    If result.Value.IsBoolean Then

                        ' Boolean.ToString gives "True" or "False".
                        subMethod.AddVariable(result.Name, result.Value.GetBoolean().ToString)

                    ElseIf result.Value.IsNumber Then

                        ' c.f. Utility.FileTypes.MethodResultFileFormat.ResultValueField.AssignValue
                        subMethod.AddVariable(result.Name, result.Value.GetNumber(Nothing).ToString(CultureInfo.InvariantCulture))

                    ElseIf result.Value.IsString Then

                        ' Strings are passed unchanged; results that are not Boolean, number or
                        ' string add no variable.
                        subMethod.AddVariable(result.Name, result.Value.GetString(Nothing))

                    End If
                End If
            Next

            ' Must follow the AddVariable loop so the new values are the ones substituted.
            subMethod.SubstituteVariables()

            ' Registered as enabled only after a successful build.
            MyTool_gb.AddExperiment(szExpName, True)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            Return False
        End Try
        Return True


    End Function

    ''' <summary>
    ''' Applies the same rule as GetFrm after each toggle: Next stays enabled only while at least
    ''' one box is checked.
    ''' </summary>
    Public Sub CbLbSetCheck(ByVal lIndex As Integer, ByVal checked As Boolean)
        Try

            CBList.LbSetCheck(lIndex, checked)
            ComboDlg.DefInstance.NextBtn.Enabled = CBList.CheckCount > 0

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Any failure, such as an index out of range, is shown and yields an empty string.
    ''' </summary>
    Public Function CbLbGetHelpText(ByRef lIndex As Integer) As String
        Try

            CbLbGetHelpText = CBList.Item(lIndex).szHelpText

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
            CbLbGetHelpText = ""
        End Try

    End Function

    '#pragma mark optionList
    Public Sub OptLbChange(ByRef lIndex As Integer)
        ' Changes the selection that NextSeq, OptLbGetHelpText and GetFrm read through
        ' SelectedItem.
        Try

            OptList.LbChange(lIndex)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Preset to an empty string so an exception still returns a value.
    ''' </summary>
    Public Function OptLbGetHelpText() As String
        OptLbGetHelpText = ""
        Try
            OptLbGetHelpText = OptList.SelectedItem.szHelpText
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    '#pragma mark help
    Public Sub ShowHelp()
        Try

            ' Opens the tool's help file at this step's help context id, owned by the main window.
            WinHelp(ControlSoftware.MainForm.Handle.ToInt32, MyTool_gb.HelpFile, HELP_CONTEXT, lHelpId_lc)

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    Public Function GetHelpId() As Integer
        GetHelpId = lHelpId_lc
    End Function

    Public Function IsHelpButtonVisible() As Boolean
        ' Help shows only when the section gives a positive HelpId and the tool has a non-empty
        ' help file.
        Return (lHelpId_lc > 0 AndAlso MyTool_gb.HelpFile <> "")
    End Function

End Class
