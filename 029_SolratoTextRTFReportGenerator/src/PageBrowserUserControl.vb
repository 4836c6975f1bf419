' Shows an RTFReport one page at a time in a rich text box and offers a toolbar with one numbered
' toggle button per page. AttachToRTFReportAndRichTextBox stores the report and the box.
' SetupPageButtons then rebuilds the buttons and ShowPage loads page 1. Each button's ImageIndex
' also serves as its 1-based page number, because index 0 of the image list holds a template image
' and page images are appended after it. A page button click first raises a cancellable
' NewPageButtonClick event, and only then does ShowPage switch pages.
Imports Solrato.ExceptionManagement

Partial Public Class PageBrowserUserControl

#Region "Member variables"
    Private _rtfReport As RTFReport
    Private _richTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' 1-based number of the page last shown by ShowPage; compared with a clicked button's
    ''' ImageIndex to tell whether the click asks for a different page.
    ''' </summary>
    Private _currentPageNumber As Integer
#End Region

#Region "Event Declarations"
    ''' <summary>
    ''' Raised before a button click changes page, carrying the current and the requested page
    ''' numbers; a handler that sets Cancel keeps the current page.
    ''' </summary>
    Public Event NewPageButtonClick(ByVal sender As Object, ByVal e As NewPageButtonClickEventArgs)
#End Region

#Region "Properties"
    Public Property PageCount() As Integer
        Get
            Return _pagesToolBar.Buttons.Count
        End Get
        Set(ByVal Value As Integer)
            ' Setting the same count does nothing even when a report is attached; a different
            ' count rebuilds the buttons only while no report is attached, because an attached
            ' report sets the count from its own pages.
            If Value <> _pagesToolBar.Buttons.Count Then
                If _rtfReport Is Nothing Then
                    SetupPageButtons(Value)
                Else
                    Throw New RTFReportException(RTFReportExceptionType.PageCountIsReadOnlyWhenRTFReportIsAttached)
                End If
            End If
        End Set
    End Property

    Public Property CurrentPageNumber() As Integer
        Get
            Return _currentPageNumber
        End Get
        Set(ByVal Value As Integer)
            ' Without an attached report the new value is ignored; otherwise ShowPage checks the
            ' range and updates _currentPageNumber.
            If _rtfReport Is Nothing Then
                Return
            End If
            ShowPage(Value)
        End Set
    End Property

    Public Property Appearance() As RTFReportAppearance
        Get
            If _pagesToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat Then
                Return RTFReportAppearance.Flat
            End If
            Return RTFReportAppearance.Normal
        End Get
        Set(ByVal Value As RTFReportAppearance)
            ' Any value other than Flat maps to the Normal toolbar look.
            If Value = RTFReportAppearance.Flat Then
                _pagesToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
            Else
                _pagesToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Normal
            End If
        End Set
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Public Methods"
    '.******************************************************************************
    '. Purpose: Create default image for the toolbar pages ImageList
    '.
    '******************************************************************************
    '. Parameters:           Returns: 
    '.    pageNumber         Image   
    '.******************************************************************************
    Private Function CreatePageImage(ByVal pageNumber As Integer) As System.Drawing.Image
        ' Index 0 of the image list is the blank template; the number is drawn onto a clone of it,
        ' not onto the image taken from the list.
        Dim bitmap As System.Drawing.Image = _pagesImageList.Images(0)
        Dim image As System.Drawing.Image = CType(bitmap.Clone, System.Drawing.Image)
        Dim graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)
        Dim font As New System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
        Dim stringFormat As New System.Drawing.StringFormat()

        stringFormat.Alignment = System.Drawing.StringAlignment.Center
        stringFormat.LineAlignment = System.Drawing.StringAlignment.Center

        ' The number is centred in a 12 by 16 pixel box at the top-left corner, so page 7 draws
        ' "7" in the middle of that box.
        graphics.DrawString(pageNumber.ToString, font, System.Drawing.SystemBrushes.ControlText, New System.Drawing.RectangleF(0, 0, 12, 16), stringFormat)
        font.Dispose()
        stringFormat.Dispose()
        graphics.Dispose()
        bitmap.Dispose()

        Return image
    End Function

    '.******************************************************************************
    '. Purpose: Create a toolbar button for the current page and add it to the 
    '.          toolbar
    '.
    '******************************************************************************
    '. Parameters:           Returns: 
    '.    pageNumber         
    '.******************************************************************************
    Private Sub CreateToolbarPageButton(ByVal pageNumber As Integer)
        ' The image is appended before the button is made; with the template at 0 and pages added
        ' in order from 1, page n's image lands at index n, so ImageIndex = pageNumber points at
        ' it.
        _pagesImageList.Images.Add(CreatePageImage(pageNumber))

        Dim pageButton As New System.Windows.Forms.ToolBarButton

        With pageButton
            .ImageIndex = pageNumber
            ' Toggle style lets ShowPage mark the current page by pushing its button.
            .Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
            .Pushed = False
            .PartialPush = False
        End With

        _pagesToolBar.Buttons.Add(pageButton)
    End Sub

    '.******************************************************************************
    '. Purpose: Create one button for each page in the document
    '.
    '******************************************************************************
    '. Parameters:           Returns: 
    '.    totalNumberOfPages
    '.******************************************************************************
    Private Sub SetupPageButtons(ByVal totalNumberOfPages As Integer)
        Dim pageNumber As Integer

        ' Buttons and every page image except the template at index 0 are removed, walking
        ' backwards so RemoveAt does not shift the indexes still to be removed; this restarts page
        ' images at index 1 for the rebuild.
        _pagesToolBar.Buttons.Clear()

        For pageNumber = _pagesImageList.Images.Count - 1 To 1 Step -1
            _pagesImageList.Images.RemoveAt(pageNumber)
        Next

        For pageNumber = 1 To totalNumberOfPages
            CreateToolbarPageButton(pageNumber)
        Next

        ' Needs at least one page: with zero buttons, ShowPage(1) fails its range check and
        ' throws.
        ShowPage(1)
    End Sub

    '.******************************************************************************
    '. Purpose: Show page for specified page number
    '.
    '******************************************************************************
    '. Parameters:           Returns: 
    '.    pageNumber         
    '.******************************************************************************
    Public Sub ShowPage(ByVal pageNumber As Integer)
        Dim button As System.Windows.Forms.ToolBarButton

        ' The valid range is 1 to the button count; with 5 buttons, 0 or 6 throws an
        ' RTFReportException carrying the value and the text "(1 - 5)".
        If pageNumber < 1 OrElse pageNumber > _pagesToolBar.Buttons.Count Then
            Throw New RTFReportException(35, pageNumber.ToString, "(1 - " & _pagesToolBar.Buttons.Count & ")")
        End If

        If Not _richTextBox Is Nothing AndAlso Not _rtfReport Is Nothing Then
            ' RtfPages is zero-based, so page 1 is element 0; the caret is then placed at the
            ' start of the page text.
            _richTextBox.Rtf = _rtfReport.RtfPages(pageNumber - 1)
            _richTextBox.Select(0, 0)
        End If

        _currentPageNumber = pageNumber

        ' The one button whose ImageIndex equals the page ends up pushed, and all others are
        ' released.
        For Each button In _pagesToolBar.Buttons
            If button.ImageIndex = pageNumber Then
                button.Pushed = True
            Else
                button.Pushed = False
            End If
        Next
    End Sub

    Public Sub AttachToRTFReportAndRichTextBox(ByVal rtfReport As RTFReport, ByVal richTextBox As System.Windows.Forms.RichTextBox)
        ' Stored before SetupPageButtons runs, because ShowPage loads page text only when both
        ' fields are set.
        _rtfReport = rtfReport
        _richTextBox = richTextBox

        With richTextBox
            .Multiline = True
            .ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Both
            .WordWrap = False
            .MaxLength = Int32.MaxValue
            ' The whole report text is loaded first and is then replaced by page 1 when
            ' SetupPageButtons calls ShowPage.
            .Rtf = rtfReport.RtfText
            .ReadOnly = True
            .Select(0, 0)
        End With

        ' The button count follows the report's pages, which is why PageCount refuses a different
        ' count once a report is attached.
        SetupPageButtons(rtfReport.RtfPages.Count)
    End Sub
#End Region

#Region "Toolbar button handling"
    Private Sub _pagesToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles _pagesToolBar.ButtonClick
        Dim newPageButtonClickEventArgs As NewPageButtonClickEventArgs

        Try
            ' The toolbar toggles a button when it is clicked, so clicking the current page's
            ' button would release it; it is pushed again instead of raising the event.
            If e.Button.ImageIndex <> _currentPageNumber Then
                newPageButtonClickEventArgs = New NewPageButtonClickEventArgs(_currentPageNumber, e.Button.ImageIndex)
                RaiseEvent NewPageButtonClick(Me, newPageButtonClickEventArgs)

                ' On cancel the clicked button is released; the current page's button was not
                ' touched by the click and stays pushed.
                If newPageButtonClickEventArgs.Cancel Then
                    e.Button.Pushed = False
                    Return
                End If

                ShowPage(e.Button.ImageIndex)
            Else
                e.Button.Pushed = True
            End If

        Catch ex As Exception
            ' Errors from event handlers or from ShowPage are shown in a dialog owned by the
            ' parent form instead of leaving the click handler.
            ExceptionManager.Instance.ShowDialog(Me.ParentForm, ex)
        End Try
    End Sub
#End Region

End Class
