' Shows wizard results as pages of RTF text and, on request, prints the stored result streams as a
' paged report. ResultsDoModal keeps the data collection and sizes the controls through
' AlignButtons. InitializeControls then loads the first RTF item, creates the RTFScrollCls page
' helper and starts a timer that keeps the buttons current, and the dialog is shown modally. The
' Back, Next and Close handlers set eRet_lc and DialogResult, which ends ShowDialog, so
' ResultsDoModal can return eRet_lc. Callers must use ResultsDoModal, because DoModal always
' throws, and colData_lc must be set before AlignButtons or InitializeControls run.
Option Strict Off
Option Explicit On

Imports log4net
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.Windows.Forms.ReportControl
Imports System.Windows.Forms
Imports System.Collections.Specialized
Imports Solrato.Text.RTFReportGenerator
Imports Solrato.ExceptionManagement
Imports Solrato.Framework.Exceptions
Imports Solrato.Data.DataManagementBase

Friend Class ResultDlg

	Public Sub New()
		MyBase.New()
		' An instance becomes the shared default when the DefInstance getter creates it (the flag
		' is set then) or when this type declares the entry point; an entry point of Nothing
		' raises an exception that the empty Catch swallows.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

    Private Shared m_vb6FormDefInstance As ResultDlg
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Creates a new form whenever the stored one is Nothing or disposed, raising
    ''' m_InitializingDefInstance around the constructor so that it registers itself.
    ''' </summary>
    Public Shared Property DefInstance() As ResultDlg
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New ResultDlg()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As ResultDlg)
            m_vb6FormDefInstance = Value
        End Set
    End Property

	''' <summary>
	''' Value that ResultsDoModal returns; reset to 0 on entry and set by the Back, Next and
	''' QueryClose paths.
	''' </summary>
	Private eRet_lc As WizardReturnValue
	''' <summary>
	''' Page-navigation helper, created in InitializeControls and cleared on Closed; every handler
	''' that uses it expects it to exist.
	''' </summary>
	Private Scroll_lc As RTFScrollCls
	''' <summary>
	''' One-based VB Collection of RTF strings; item 1 is shown first and each tab's Tag indexes
	''' into it.
	''' </summary>
	Private colData_lc As Collection
	
	''' <summary>
	''' Acts only on the shared default instance, and only if it is still alive.
	''' </summary>
	Public Shared Sub CloseIfOpen()
		If Not m_vb6FormDefInstance Is Nothing AndAlso Not m_vb6FormDefInstance.IsDisposed Then
			m_vb6FormDefInstance.Close()
		End If
	End Sub
	
	Public Overrides Function DoModal() As WizardReturnValue
		'make sure that app specific dodialog is used
		' - used by reader utility to print more than one report (= protocol for all tools)
		Throw New ToolDriverException(ToolDriverExceptionType.WrongResultsDoModal)
		
	End Function
	
	'called by the wizardCtlIntf class
	' does both, input and result
	Public Function ResultsDoModal(ByVal colData As Collection, Optional ByVal colTabs As Collection = Nothing) As WizardReturnValue
		Dim sTab As String
		Try
			ResultsDoModal = 0
			eRet_lc = 0
			' An empty collection shows nothing, and the function returns 0.
			If colData.Count > 0 Then
				colData_lc = colData
				AlignButtons()
				
				' The accept box appears only when a download was requested, is not automatic, and
				' variables are not yet loaded; it is usable only when they are valid.
				If DlgData.bDownloadVars And Not DlgData.bAutoDownload And Not DlgData.bVarsLoaded Then
					AcceptChk.Visible = True
					AcceptChk.Enabled = DlgData.bVarsOk
				Else
					AcceptChk.Visible = False
				End If
				
				' The wizard position is set from the size AlignButtons just computed, so the two
				' calls must stay in this order.
				wizardService_gb.SetupInitialWizardPosition(Me.Width, Me.Height)
				wizardService_gb.SetWizardPosition(Me)
				
				InitializeControls()
				If Not colTabs Is Nothing Then
					' Tags start at 1 to match the one-based Collection, so tab n shows
					' colData_lc(n).
					Dim i As Integer = 1
					For Each sTab In colTabs
						Dim Tab As New System.Windows.Forms.TabPage(sTab)
						Tab.Tag = i
						_resultsTabControl.TabPages.Add(Tab)
						i = i + 1
					Next
				End If
				
				' Blocks until a handler sets DialogResult or the user closes the window.
				ShowDialog(ControlSoftware.MainForm)
				DlgData = Nothing
				Me.Close()
			End If
			' If an exception occurs after the first line, the catch runs and the result stays at
			' 0.
			ResultsDoModal = eRet_lc
		Catch ex As System.Exception
			ControlSoftware.ShowExceptionMessage(ex)
		End Try
		
	End Function
	
	Public Overrides Sub InitializeControls()
		
		Try
			' Guards against an empty collection before the one-based item 1 is read.
			If colData_lc.Count < 1 Then Exit Sub
			_resultsRichTextBox.Rtf = CType(colData_lc(1), String)
			Scroll_lc = New RTFScrollCls
			Scroll_lc.Init(Me, _resultsRichTextBox)
			UpdateButtons()
			' Puts the caret at the start so the display opens at the top of the text.
			_resultsRichTextBox.SelectionStart = 0
			_resultsRichTextBox.SelectionLength = 0
			
			' Help is shown only with a positive help id and a non-empty help file; `And`
			' evaluates both sides.
			HelpBtn.Visible = DlgData.GetHelpId > 0 And MyTool_gb.HelpFile <> ""
			
			' Every 500 ms the Tick handler re-runs UpdateButtons, so Next follows the accept box
			' and the current page.
			Timer1.Interval = 500
			Timer1.Enabled = True
			
		Catch ex As System.Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try
		
	End Sub
	
	''' <summary>
	''' No-op that always succeeds; QueryClose and the Next handler still call it before returning a
	''' result.
	''' </summary>
	Public Overrides Function BagIO(ByVal direction As BagIODirection) As Boolean
		Return True
	End Function
	
	'ask if user really wants to close
	Public Function QueryClose() As Boolean
		' QueryClose = True if form can be closed, False if it must remain active.  Tool dialogs and windows should override this
		
		Dim Result As System.Windows.Forms.DialogResult
		
		Try
			' The prompt appears only while the accept box is usable; any answer but Yes keeps the
			' dialog open without touching eRet_lc.
			If AcceptChk.Enabled And AcceptChk.Visible Then
				Result = Resources.MessageBox(MessageResourceId.CloseWithoutDownloadPrompt, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
				If Result <> System.Windows.Forms.DialogResult.Yes Then
					Return False
				End If
			End If
			BagIO(BagIODirection.ToBag)
			
			eRet_lc = WizardReturnValue.Close
			
			Return True
		Catch ex As System.Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)
			Return False
		End Try
		
	End Function
	
	Public Sub AlignButtons()
		
		Try
			
			' Treats the sizes as twips (1440 per inch), e.g. 7200 twips at 96 DPI gives 480 px;
			' height never drops below FORM_MIN_HEIGHT_PX.
			Width = CInt(DlgData.lWidth * CreateGraphics().DpiX / 1440)
			Height = Math.Max(FORM_MIN_HEIGHT_PX, CInt(DlgData.lHeight * CreateGraphics().DpiY / 1440))
			
			' Tabs appear only with more than one data item; the text box then sits inside the tab
			' page area, 27 px down to clear the tab headers.
			If colData_lc.Count > 1 Then
				_resultsTabControl.Visible = True
				_resultsTabControl.Top = 16
				_resultsTabControl.Left = 8
				_resultsTabControl.Width = ClientRectangle.Width - 16
				_resultsTabControl.Height = ClientSize.Height - _resultsTabControl.Top - BTNS_PNL_HEIGHT_PX
				
				_resultsRichTextBox.Left = _resultsTabControl.Left + 8
				_resultsRichTextBox.Top = _resultsTabControl.Top + 27
				_resultsRichTextBox.Width = _resultsTabControl.Width - 16
				_resultsRichTextBox.Height = _resultsTabControl.Height - 35
			Else
				_resultsTabControl.Visible = False
				_resultsRichTextBox.Left = 8
				_resultsRichTextBox.Top = 16
				_resultsRichTextBox.Width = ClientRectangle.Width - 16
				_resultsRichTextBox.Height = ClientSize.Height - _resultsRichTextBox.Top - BTNS_PNL_HEIGHT_PX
			End If
			
			' Button panel spans the full width at the bottom, matching the BTNS_PNL_HEIGHT_PX
			' reserved above.
			BtnsPnl.Left = 0
			BtnsPnl.Height = BTNS_PNL_HEIGHT_PX
			BtnsPnl.Width = ClientRectangle.Width
			BtnsPnl.Top = ClientRectangle.Height - BtnsPnl.Height
			
			HelpBtn.Height = BTN_HEIGHT_PX
			HelpBtn.Width = BTN_WIDTH_PX
			HelpBtn.Top = 8
			HelpBtn.Left = 8
			
			PrintBtn.Height = BTN_HEIGHT_PX
			PrintBtn.Width = BTN_WIDTH_PX
			PrintBtn.Top = HelpBtn.Top
			' Print moves right of Help only when DlgData reports the help button visible;
			' otherwise it takes Help's slot at 8 px.
			If Not DlgData Is Nothing AndAlso DlgData.IsHelpButtonVisible = True Then
				PrintBtn.Left = HelpBtn.Left + HelpBtn.Width + 7
			Else
				PrintBtn.Left = 8
			End If
			
			AcceptChk.Height = 23
			AcceptChk.Top = HelpBtn.Top
			AcceptChk.Left = PrintBtn.Left + PrintBtn.Width + 7
			
			CloseBtn.Height = BTN_HEIGHT_PX
			CloseBtn.Width = BTN_WIDTH_PX
			CloseBtn.Top = HelpBtn.Top
			' Close is right-aligned, Next sits 7 px to its left, and Back touches Next with no
			' gap.
			CloseBtn.Left = BtnsPnl.Width - CloseBtn.Width - 8
			
			NextBtn.Height = BTN_HEIGHT_PX
			NextBtn.Width = BTN_WIDTH_PX
			NextBtn.Top = HelpBtn.Top
			NextBtn.Left = CloseBtn.Left - NextBtn.Width - 7
			
			BackBtn.Height = BTN_HEIGHT_PX
			BackBtn.Width = BTN_WIDTH_PX
			BackBtn.Top = HelpBtn.Top
			BackBtn.Left = NextBtn.Left - BackBtn.Width
			
		Catch ex As System.Exception
			ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try
	End Sub
    ''' <summary>
    ''' Each result key can give several pages, each added as its own section titled "key - n", e.g.
    ''' "Run - 1", "Run - 2".
    ''' </summary>
    Public Sub DefineReportSections(ByVal report As ReportConfiguration, ByVal wizardService As WizardService)
        Dim reportKey As String
        Dim reportSection As String
        Dim nPageNo As Integer
        Dim reportSectionPages As StringCollection

        Dim resultsDataTable As OrderedKeyHashtable = LoadResults(wizardService)
        For Each reportKey In resultsDataTable.Keys()
            reportSectionPages = GetRTFReportPages(resultsDataTable, reportKey)
            nPageNo = 1
            For Each reportSection In reportSectionPages
                report.AddReportSection("ToolDriverWizardResults", reportKey & " - " & nPageNo.ToString, reportSection, True)
                nPageNo = nPageNo + 1
            Next
        Next
    End Sub
    ''' <summary>
    ''' Places the section key into the Table.OnePageRTF column variable of a single new row.
    ''' </summary>
    Public Sub DefineReportSectionData(ByVal e As PrepareReportSectionEventArgs, ByVal wizardService As WizardService)
        Dim tableRow As TableRowItem = e.TableRows.AddTableRow
        tableRow.SetColumnVariable("Table.OnePageRTF", e.ReportSection.Key)
    End Sub
	
	Public Overrides Function VerifyAndBuild(ByRef returnedErrorMessage As String, Optional ByRef offendingControl As System.Windows.Forms.Control = Nothing) As Boolean
		
		Return True
		
	End Function
	
	''' <summary>
	''' Branch order matters: on the last page bStart or a checked accept box gives an enabled Start
	''' button before bEnd can disable Next. Back is disabled only on the first page when bBack is
	''' False.
	''' </summary>
	Private Sub UpdateButtons()
		Try
			If DlgData.bStart And Scroll_lc.IsLastPage() Then
				NextBtn.Text = Resources.GetString(StringResourceId.StartButton)
				NextBtn.Enabled = True
			ElseIf (AcceptChk.CheckState = CheckState.Checked And Scroll_lc.IsLastPage()) Then
				NextBtn.Text = Resources.GetString(StringResourceId.StartButton)
				NextBtn.Enabled = True
			ElseIf DlgData.bEnd And Scroll_lc.IsLastPage() Then
				NextBtn.Text = Resources.GetString(StringResourceId.NextButton)
				NextBtn.Enabled = False
			Else
				NextBtn.Text = Resources.GetString(StringResourceId.NextButton)
				NextBtn.Enabled = True
			End If
			
			If Not DlgData.bBack And Scroll_lc.IsFirstPage() Then
				BackBtn.Enabled = False
			Else
				BackBtn.Enabled = True
			End If
		Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try
	End Sub

    ''' <summary>
    ''' Reads ResultsCount from the ResultsSection bag, then takes stream "Results" &amp; n with
    ''' label "ResultsTab" &amp; n. A missing bag or a count of 0 yields an empty table and so
    ''' prints nothing.
    ''' </summary>
    Private Function LoadResults(ByVal wizardService As WizardService) As OrderedKeyHashtable
        Dim resultsDataTable As New OrderedKeyHashtable(StringComparer.InvariantCultureIgnoreCase)

        If Not wizardService.ResultsPropertyBags.ContainsBag("ResultsSection") Then Return resultsDataTable
        Dim resultsPropertyBag As XmlBag = wizardService.ResultsPropertyBags.GetOrCreateXmlBag("ResultsSection")
        Dim nResultsCount As Integer = resultsPropertyBag.GetInteger("ResultsCount", 0)
        Dim suffixedTabLabel As String

        For nResultsNumber As Integer = 1 To nResultsCount
            Dim resultString As String = CType(ControlSoftware.GetResultFile().GetDataReader.AppDataStreams("Results" + CType(nResultsNumber, String)), AppDataStreamItemBase).StreamData
            Dim tabLabel As String = resultsPropertyBag.GetString("ResultsTab" + CType(nResultsNumber, String), "")
            ' Labels compare case-insensitively, so "Run", "Run", "run" become "Run", "Run - 2",
            ' "run - 3", the suffix rising until it is unused.
            If resultsDataTable.ContainsKey(tabLabel) Then
                ' does this key already have an entry...
                Dim nAppend As Integer = 2
                Do
                    suffixedTabLabel = tabLabel & " - " & nAppend.ToString
                    If Not resultsDataTable.ContainsKey(suffixedTabLabel) Then
                        tabLabel = suffixedTabLabel
                        Exit Do
                    End If
                    nAppend += 1
                Loop
            End If
            resultsDataTable.Add(tabLabel, resultString)
        Next
        Return resultsDataTable
    End Function

    ''' <summary>
    ''' _printRichTextBox is used as a scratch buffer, and its RTF is overwritten.
    ''' </summary>
    Private Function GetRTFReportPages(ByVal dataTable As OrderedKeyHashtable, ByVal reportKey As String) As StringCollection
        Dim rtfSections As New StringCollection
        Dim resultData As String = CType(dataTable.Item(reportKey), String)
        ' Page break marker: 100 periods followed by a carriage return.
        Dim strSearchPattern As String = New String("."c, 100) + vbCr
        _printRichTextBox.Rtf = resultData
        Dim position As Integer
        ' For each marker found, the text before it is kept as a section, then everything up to
        ' the marker's end is deleted; the rest becomes the last section, so two markers give
        ' three pages and none gives one.
        Do
            position = _printRichTextBox.Find(strSearchPattern)
            If position < 0 Then Exit Do
            ' The length is position - 1, so the character just before the marker is left out of
            ' the section.
            _printRichTextBox.Select(0, position - 1)
            rtfSections.Add(_printRichTextBox.SelectedRtf)
            _printRichTextBox.Select(0, position + strSearchPattern.Length)
            _printRichTextBox.SelectedText = ""
        Loop
        rtfSections.Add(_printRichTextBox.Rtf)
        Return rtfSections
    End Function

    ''' <summary>
    ''' Adapter with the print delegate's signature that supplies wizardService_gb.
    ''' </summary>
    Private Sub DefineReportSectionDataFromDialogBoxPrintButton(ByVal e As PrepareReportSectionEventArgs)
        Me.DefineReportSectionData(e, wizardService_gb)
    End Sub

    ''' <summary>
    ''' Pages back inside the protocol first; only on the first page does it leave the dialog with a
    ''' Back result.
    ''' </summary>
    Private Sub BackBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackBtn.Click
        Try
            If Scroll_lc.GotoPrevProtocolPage() Then
                UpdateButtons()
            Else
                eRet_lc = WizardReturnValue.Back
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Abort ends ShowDialog; QueryClose has already set eRet_lc to Close.
    ''' </summary>
    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click
        Try
            If QueryClose() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
            End If
        Catch ex As System.Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards keystrokes to the scroll helper.
    ''' </summary>
    Private Sub ResultDlg_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            Scroll_lc.OnKeyDown(eventArgs)
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only a Cancel result, such as closing from the title bar, asks QueryClose; the buttons set
    ''' OK or Abort, so they are not asked twice.
    ''' </summary>
    Private Sub ResultDlg_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                If Not QueryClose() Then
                    eventArgs.Cancel = True
                End If
            End If
        Catch ex As System.Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Stopping the timer keeps Tick from calling UpdateButtons after Scroll_lc is cleared.
    ''' </summary>
    Private Sub ResultDlg_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Try
            Scroll_lc = Nothing
            Timer1.Enabled = False
        Catch ex As System.Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Private Sub HelpBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpBtn.Click
        Try
            DlgData.ShowHelp()
        Catch ex As System.Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Pages forward first; only at the last page does it decide on the download and leave the
    ''' dialog.
    ''' </summary>
    Private Sub NextBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextBtn.Click
        Try
            If Scroll_lc.GotoNextProtocolPage() Then
                UpdateButtons()
                Exit Sub
            Else
                ' in case we are at the end of the protocol report, check if we are downloading the variables
                If DlgData.bVarsOk And (AcceptChk.CheckState = CheckState.Checked Or DlgData.bAutoDownload) And Not DlgData.bVarsLoaded Then
                    DlgData.bDownloadVars = True
                    ' On a build failure the dialog stays open with eRet_lc at 0.
                    If Not DlgData.BuildVarExp Then
                        Resources.MessageBox(MessageResourceId.DownloadExperimentBuildFailure, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        eRet_lc = 0
                        Exit Sub
                    End If
                    DlgData.bVarsLoaded = True
                Else
                    DlgData.bDownloadVars = False
                End If
            End If
            BagIO(BagIODirection.ToBag)
            eRet_lc = WizardReturnValue.Next
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
		End Try

    End Sub

    ''' <summary>
    ''' Prints from the stored result streams through LoadResults, not from the text on screen.
    ''' </summary>
    Private Sub PrintBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintBtn.Click
        Try
            Dim report As New ReportConfiguration
            DefineReportSections(report, wizardService_gb)
            ControlSoftware.PrintReport(report, New DefinePrintSectionDataDelgate(AddressOf DefineReportSectionDataFromDialogBoxPrintButton), True, True)
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each tab's Tag is its one-based index into colData_lc.
    ''' </summary>
    Private Sub _resultsTabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _resultsTabControl.SelectedIndexChanged
        Try
            If _resultsTabControl.SelectedIndex >= 0 AndAlso Not colData_lc Is Nothing Then
                _resultsRichTextBox.Rtf = CType(colData_lc(CType(_resultsTabControl.SelectedTab.Tag, Integer)), String)
            End If
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Polls the button state, since the accept box and paging can change it.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Try
            UpdateButtons()
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(Me, ex)
        End Try

    End Sub

End Class
