Option Strict On
Option Explicit On 

Imports System.ComponentModel

Imports System.Runtime.InteropServices

Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Solrato.ExceptionManagement

#Region "RTFReport class"

''' <summary>
''' Represents a report which contains different variables. These variables can have different
''' values at different points of the report. A report can be shown on the screen or printed to
''' a printer. 
''' </summary>
Public Class RTFReport

#Region "Private memebers"

    'The RichTextBox is an invisible control used for manipulating the rtf text and
    'for formating the text before we print it.
    Private _richTextBox As New RichTextBox
    Private _printRichTextBox As New RichTextBox

    Private _title As String
    Private _usedVaraibles As New Hashtable( _
                                    CaseInsensitiveHashCodeProvider.DefaultInvariant, _
                                        CaseInsensitiveComparer.DefaultInvariant)
    'Hashtable containing variable that does not appear in the result file
    Private _missingVaraibles As New Hashtable( _
                                    CaseInsensitiveHashCodeProvider.DefaultInvariant, _
                                        CaseInsensitiveComparer.DefaultInvariant)

    'Text of all the pages of the document
    Private _rtfPages As New Specialized.StringCollection

    Private _batchEvaluator As BatchEvaluator

    ''' <summary>
    ''' Shown on screen in place of each "#New Page" marker. InitializeRTFPages splits on this
    ''' exact string, so changing it stops earlier saved reports from splitting.
    ''' </summary>
    Public ReadOnly PAGEBREAK_STRING As String = New String("."c, 100)

    ''' <summary>
    ''' The paragraph end as Find sees it: a carriage return in the Windows rich edit control,
    ''' a line feed in Mono's RichTextBox.
    ''' </summary>
    Private Shared ReadOnly PARAGRAPH_MARK As String = If(Type.GetType("Mono.Runtime") Is Nothing, vbCr, vbLf)
#End Region

#Region "Public API"

#Region "Constructors"

    ''' <summary>
    ''' Creates an RTFReport object given the definition and the result files.
    ''' </summary>
    Public Sub New(ByVal definitionFileName As String, ByVal resultFileName As String)
        Dim definitionRTFFileName As String
        Dim loadedResultFile As ResultFile

        ' The template is the ".brt" file next to the definition. For example, "C:\d\x.def"
        ' gives "C:\d\x.brt".
        definitionRTFFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(definitionFileName), System.IO.Path.GetFileNameWithoutExtension(definitionFileName)) & ".brt"
        _richTextBox.LoadFile(definitionRTFFileName)
        ' This single page is replaced when PrepareReport rebuilds _rtfPages from the
        ' substituted text.
        _rtfPages.Add(FixBuggyRtf(_richTextBox.Rtf))

        _title = System.IO.Path.GetFileNameWithoutExtension(resultFileName)

        loadedResultFile = New ResultFile(resultFileName)
        _batchEvaluator = New BatchEvaluator(definitionFileName, loadedResultFile)
        _batchEvaluator.Run()
        PrepareReport(_batchEvaluator)
    End Sub

    ''' <summary>
    ''' Creates an RTFReport object given the definition and the result files.
    ''' </summary>
    Public Sub New(ByVal definitionFileName As String, ByVal loadResultFileName As String, ByVal displayResultFileName As String)
        Dim definitionRTFFileName As String
        Dim loadedResultFile As ResultFile

        definitionRTFFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(definitionFileName), System.IO.Path.GetFileNameWithoutExtension(definitionFileName)) & ".brt"
        _richTextBox.LoadFile(definitionRTFFileName)
        _rtfPages.Add(FixBuggyRtf(_richTextBox.Rtf))

        ' The title comes from the display name, while values are read from
        ' loadResultFileName.
        _title = System.IO.Path.GetFileNameWithoutExtension(displayResultFileName)

        loadedResultFile = New ResultFile(loadResultFileName, displayResultFileName)
        _batchEvaluator = New BatchEvaluator(definitionFileName, loadedResultFile)
        _batchEvaluator.Run()
        PrepareReport(_batchEvaluator)
    End Sub
    ''' <summary>
    ''' Creates an RTFReport object from an rtf file or rtf text string. 
    ''' </summary>
    ''' <param name="rtfTextOrPath">Specify if the string parameter contains RTF 
    ''' text or the path to the file containing RTF text.</param>
    ''' <param name="fromFile">True if the first parameter contains a file path or False 
    ''' if it contains rtf text.</param>
    ''' <param name="title"> The title of the report.</param>
    Public Sub New(ByVal rtfTextOrPath As String, ByVal fromFile As Boolean, ByVal title As String)
        _title = title

        If fromFile Then
            _richTextBox.LoadFile(rtfTextOrPath)
        Else
            _richTextBox.Rtf = rtfTextOrPath
        End If

        ' The text is expected to hold dotted page-break lines already. No variables are
        ' substituted.
        InitializeRTFPages(FixBuggyRtf(_richTextBox.Rtf))
    End Sub

    ''' <summary>
    ''' Creates an RTFReport object from an rtf file or rtf text string and substitutes 
    ''' variables that can be evaluated by a BatchEvaluator. When calling this constructor 
    ''' the BatchEvaluator has already been run for the current batch result file.
    ''' </summary>
    ''' <param name="rtfTextOrPath">Specify if the string parameter contains RTF text or 
    ''' the path to the file containing RTF text.</param>
    ''' <param name="fromFile">True if the first parameter contains a file path or False 
    ''' if it contains rtf text.</param>
    ''' <param name="title">The title of the report.</param>
    ''' <param name="evaluator">BatchEvaluator object that has already been run for the 
    ''' current batch result file.</param>
    Public Sub New(ByVal rtfTextOrPath As String, ByVal fromFile As Boolean, ByVal title As String, ByVal evaluator As BatchEvaluator)
        ' _batchEvaluator is not set here, so the BatchEvaluator property returns Nothing for
        ' reports built this way.
        Me.New(rtfTextOrPath, fromFile, title)
        PrepareReport(evaluator)
    End Sub

#End Region

    ''' <summary>
    ''' This should be called when the value of some variables has changed.
    ''' Then we have to re-substitute all the variables.
    ''' </summary>
    Public Sub PrepareReport(ByVal evaluator As BatchEvaluator)
        ' The substitute of the variables eventually fails (#NA)
        SubstituteAllVariables(evaluator)
        ' even if the substitute of the variables fails, we have to insert the page breaks
        InsertPageBreaks()
    End Sub

    ''' <summary>
    ''' Saves this report to an rtf file.
    ''' </summary>
    ''' <param name="fileName">The path of the RTF file where we want to save this report.</param>
    Public Sub SaveFile(ByVal fileName As String)
        _richTextBox.SaveFile(fileName)
    End Sub

    ''' <summary>
    ''' Creates and returns an RTFReport that is a shallow copy of this one.
    ''' </summary>
    Public Function Clone() As RTFReport
        ' MemberwiseClone copies references, so the clone shares the RichTextBoxes, page
        ' collections and variable tables with this report.
        Return CType(Me.MemberwiseClone, RTFReport)
    End Function


    ''' <summary>
    ''' Returns all the variables that are included in the report but does not appear in the result file.
    ''' </summary>
    ''' <returns>Returns a string array containing the missing variables.</returns>
    Function GetAllMissingVariables() As String()
        Dim result As String()

        ' An empty array is returned rather than Nothing. Names are sorted.
        If _missingVaraibles.Count = 0 Then
            Return New String() {}
        End If

        ReDim result(_missingVaraibles.Count - 1)
        _missingVaraibles.Keys.CopyTo(result, 0)

        Array.Sort(result)
        Return result
    End Function

#Region "Printing members"

    ''' <summary>
    ''' The title of the document.
    ''' </summary>
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

#Region "PrintPage"

    ''' <summary>
    ''' Prints the a given page of the report.
    ''' </summary>
    ''' <param name="e">Contains information of the PrintDocument's page.</param>
    ''' <param name="pageNumber">The page number to print.</param>
    Public Function PrintPage(ByVal e As PrintPageEventArgs, ByVal pageNumber As Integer) As Boolean
        Dim pageRtfText As String

        ' Page numbers are 1-based. During a print job they index printer pages; otherwise
        ' they index logical pages. Out-of-range numbers throw InvalidPageNumber.
        If Not _printPages Is Nothing Then
            If pageNumber < 1 OrElse pageNumber > _printPages.Count Then
                Throw New RTFReportException(RTFReportExceptionType.InvalidPageNumber)
            End If

            pageRtfText = _printPages.Item(pageNumber - 1)
        Else
            If pageNumber < 1 OrElse pageNumber > _rtfPages.Count Then
                Throw New RTFReportException(RTFReportExceptionType.InvalidPageNumber)
            End If

            pageRtfText = _rtfPages.Item(pageNumber - 1)
        End If

        PrintHeader(e)

        ' A separate control is used so that measuring and printing never change the text or
        ' selection of _richTextBox.
        _printRichTextBox.Rtf = pageRtfText
        FormatRange(_printRichTextBox, True, e, 0, _printRichTextBox.TextLength)
        FormatRangeDone(_printRichTextBox)

        PrintFooter(e, pageNumber)
    End Function

#End Region

#Region "PrintReport"

    ''' <value>Gets or sets the desired margins for the printed document</value>
    Public Property PrintingMargins() As Printing.Margins
        Get
            Return _printingMargins
        End Get
        Set(ByVal Value As Printing.Margins)
            _printingMargins = Value
        End Set
    End Property


    ''' <value>PrintDocument used when no PrintDocument is passed as parameter</value>
    Private WithEvents _printDocument As System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Gets the rich text of the report.
    ''' </summary>
    Public ReadOnly Property RtfText() As String
        Get
            Return FixBuggyRtf(_richTextBox.Rtf)
        End Get
    End Property

    ''' <summary>
    ''' Gets all the pages generated by the raw Rtf text
    ''' </summary>
    Public ReadOnly Property RtfPages() As Specialized.StringCollection
        Get
            Return _rtfPages
        End Get
    End Property

    ''' <summary>
    ''' Gets the raw text of the report.
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            Return FixBuggyRtf(_richTextBox.Text)
        End Get
    End Property

    Public ReadOnly Property BatchEvaluator() As BatchEvaluator
        Get
            Return _batchEvaluator
        End Get
    End Property


    ''' <summary>
    ''' This is used when the user want to print the report 
    ''' with out passing a PrintDocument
    ''' </summary>
    Private Shared _printDialog As PrintDialog

    ''' <summary>
    ''' Marks that no page range was chosen.
    ''' </summary>
    Private Const ALLPAGES As Integer = -1

    Private _printPageNumber As Integer, _printFromPage As Integer = ALLPAGES, _printToPage As Integer = ALLPAGES
    ''' <summary>
    ''' Nothing outside a print job. While a job runs, it holds the printer pages.
    ''' </summary>
    Private _printPages As Specialized.StringCollection = Nothing
    ''' <summary>
    ''' Values are in hundredths of an inch, given as left, right, top, bottom. That makes 1
    ''' inch on the left, 0.4 inch on the right, and 0.8 inch at the top and bottom.
    ''' </summary>
    Private _printingMargins As New Printing.Margins(100, 40, 80, 80)


    ''' <summary>
    ''' PrintDocument used in Print() and ShowPrintDialogAndPrint()
    ''' </summary>
    Private ReadOnly Property ValidPrintDocument() As System.Drawing.Printing.PrintDocument
        Get
            ' Created on first use. Later calls reuse it, so its BeginPrint, PrintPage and
            ' EndPrint handlers serve every job of this report.
            If _printDocument Is Nothing Then
                _printDocument = New System.Drawing.Printing.PrintDocument
                _printDocument.DocumentName = _title
                Me.SetupPrintingMargins(_printDocument)
            End If

            Return _printDocument
        End Get
    End Property

    ''' <summary>
    ''' Prints the given page of this report to the default printer with the default printer 
    ''' settings.
    ''' </summary>
    Public Sub PrintPage(ByVal pageNumber As Integer)
        _printFromPage = pageNumber
        _printToPage = pageNumber
        ' Margins are reapplied before every job, so changes to PrintingMargins take effect on
        ' the next print.
        SetupPrintingMargins(ValidPrintDocument)
        ValidPrintDocument.Print()
    End Sub

    ''' <summary>
    ''' Prints this report to the default printer with the default printer 
    ''' settings.
    ''' </summary>
    Public Sub PrintReport()
        _printFromPage = ALLPAGES
        _printToPage = ALLPAGES
        SetupPrintingMargins(ValidPrintDocument)
        ValidPrintDocument.Print()
    End Sub


#End Region

    ''' <summary>
    ''' Returns a collection where each item is a page associated to a 
    ''' Graphics object (the printer) and two rectangles.
    ''' </summary>
    ''' <param name="g">The printer Graphics object</param>
    ''' <param name="margin">This rectangle represents the area of the page (bounded by the printer margins) 
    ''' where the text can be placed</param>
    ''' <param name="page">This rectangle represents the area of the page
    ''' where the text can be placed, including the non-printable margins of the page. 
    ''' e.PageBounds gets the size of the page, without taking the printer margins into consideration.
    ''' </param>
    Public Function GetPrinterPages(ByVal g As System.Drawing.Graphics, _
                                    ByVal margin As System.Drawing.Rectangle, _
                                    ByVal page As System.Drawing.Rectangle) _
                                                        As Specialized.StringCollection
        ' Splits each logical page into printer pages by measuring how much text fits inside
        ' the margin rectangle. The printer HDC is held for the whole loop and released in
        ' Finally.
        Dim rtfPage As String
        Dim idx As Integer, newIdx As Integer
        Dim printerPages As New Specialized.StringCollection
        Dim hdc_Printer As IntPtr = g.GetHdc

        Try
            For Each rtfPage In _rtfPages
                _printRichTextBox.Rtf = rtfPage
                idx = 0

                Do
                    ' Passing False only measures. The result is the index of the first
                    ' character that did not fit on one sheet.
                    newIdx = FormatRange(_printRichTextBox, False, _
                                    hdc_Printer, margin, page, idx, _printRichTextBox.TextLength)
                    ' Where the rich edit control measures nothing (Mono's user32 answers 0),
                    ' the text is measured as plain text.
                    If newIdx <= idx Then
                        g.ReleaseHdc(hdc_Printer)
                        newIdx = FormatRange(_printRichTextBox, False, g, margin, page, idx, _printRichTextBox.TextLength)
                        hdc_Printer = g.GetHdc
                    End If

                    ' Stop when nothing fits, so the loop cannot spin forever on a page that
                    ' makes no progress.
                    If newIdx <= idx Then Exit Do

                    ' Mono's RichTextBox selects nothing when a selection that runs to the end
                    ' starts where the one before it ended, so the selection is cleared first.
                    _printRichTextBox.Select(0, 0)
                    _printRichTextBox.Select(idx, newIdx - idx)
                    printerPages.Add(_printRichTextBox.SelectedRtf)
                    idx = newIdx

                Loop While newIdx < _printRichTextBox.TextLength

                ' Frees the layout data the control cached for the measuring calls on this
                ' page.
                FormatRangeDone(_printRichTextBox)
            Next
        Finally
            g.ReleaseHdc(hdc_Printer)
        End Try

        Return printerPages
    End Function


    ''' <summary>
    ''' Displays a PrintDialog and prints this report aftre ok to the printer 
    ''' specified in the PrintDialog
    ''' </summary>
    Public Function ShowPrintDialogAndPrint(ByVal parent As System.Windows.Forms.Form) As Boolean
        ' Shared by all reports. The overload below rebinds Document to this report's
        ' PrintDocument on each call.
        If _printDialog Is Nothing Then
            _printDialog = New System.Windows.Forms.PrintDialog
            _printDialog.Document = ValidPrintDocument
            _printDialog.AllowSomePages = True
        End If

        ' same code as duplicated below to allow the use of alternate printDialogue
        Return ShowPrintDialogAndPrint(parent, _printDialog)
    End Function

    ''' <summary>
    ''' Displays a PrintDialog and prints this report aftre ok to the printer 
    ''' specified in the PrintDialog
    ''' </summary>
    ''' <param name="printDialog">PrintDialog to display</param>
    Public Function ShowPrintDialogAndPrint(ByVal parent As System.Windows.Forms.Form, ByVal printDialog As PrintDialog) As Boolean
        ValidPrintDocument.DocumentName = _title
        If printDialog.PrinterSettings Is Nothing Then printDialog.PrinterSettings = New System.Drawing.Printing.PrinterSettings

        With printDialog.PrinterSettings
            .MinimumPage = 1
            ' The page count is not known until the first page event paginates. 999 is only
            ' the upper bound the dialog accepts.
            .MaximumPage = 999
            .FromPage = .MinimumPage
            .ToPage = .MaximumPage
            .PrintRange = Printing.PrintRange.AllPages
        End With

        printDialog.Document = ValidPrintDocument
        ValidPrintDocument.PrinterSettings = printDialog.PrinterSettings

        If printDialog.ShowDialog(parent) = DialogResult.OK Then
            With printDialog.PrinterSettings
                ' Dialog page numbers are taken as printer pages, 1-based, and counted after
                ' pagination.
                If .PrintRange = Printing.PrintRange.SomePages Then
                    _printFromPage = .FromPage
                    _printToPage = .ToPage
                Else
                    _printFromPage = ALLPAGES
                    _printToPage = ALLPAGES
                End If
            End With
            Me.SetupPrintingMargins(ValidPrintDocument)
            ValidPrintDocument.Print()
            Return True
        End If

        Return False
    End Function
#End Region

#Region "Form methods"

    ''' <summary>
    ''' Shows this report in a RTFReportForm.
    ''' </summary>
    Public Sub Show()
        ' The form is modeless and disposes itself when it closes.
        Dim reportForm As New RTFReportForm
        reportForm.Show(Me)
    End Sub

    ''' <summary>
    ''' Shows this report in a RTFReportForm.
    ''' </summary>
    ''' <param name="owner">The form that will own the report form.</param>
    Public Sub Show(ByVal owner As System.Windows.Forms.Form)
        Dim reportForm As New RTFReportForm
        reportForm.Show(owner, Me)
    End Sub

    ''' <summary>
    ''' Shows this report in a RTFReportForm. Does not return until the form 
    ''' is closed by the user.
    ''' </summary>
    ''' <returns>One of the DialogResult values.</returns>
    Public Function ShowDialog() As DialogResult
        Using reportForm As New RTFReportForm
            Return reportForm.ShowDialog(Me)
        End Using
    End Function

    ''' <summary>
    ''' Shows this report in a RTFReportForm. Does not return until the form 
    ''' is closed by the user.
    ''' </summary>
    ''' <param name="owner">The form that will own the modal dialog.</param>
    ''' <returns>One of the DialogResult values.</returns>
    Public Function ShowDialog(ByVal owner As System.Windows.Forms.Form) As DialogResult
        Using reportForm As New RTFReportForm
            Return reportForm.ShowDialog(owner, Me)
        End Using
    End Function
#End Region

#Region "Private methods and properties"

    ''' <summary>
    ''' Returns the number of twips for the given number of one hundreth of inch
    ''' </summary>
    ''' <param name="n">Number of one hundredth of inch</param>
    ''' <remarks>One inch is 1440 twips.</remarks>
    Private Function HundredthInchToTwips(ByVal n As Integer) As Integer
        ' 1440 twips per inch gives 14.4 per hundredth. For example, 100 gives 1440 and 85
        ' gives 1224.
        Return Convert.ToInt32(n * 14.4)
    End Function

    ''' <summary>
    ''' Formats a range of the contents of the RichTextBox to the PrintPageEventArgs, 
    ''' including the specified printer in it. 
    ''' </summary>
    ''' <param name="e">PrintPageEventArgs that represents the graohics object from
    ''' the PrintDocument you are using and the margin in which you want to perform 
    ''' the formatting.</param>
    ''' <param name="charFrom"> Specifies the zero-based character index 
    ''' within the RichTextBox control to start formatting.</param>
    ''' <param name="charTo"> Specifies the zero-based character index 
    ''' within the RichTextBox control to stop formatting.</param>
    ''' <returns>Returns the specified index of the character after 
    ''' the last formatted character.</returns>
    Private Function FormatRange(ByVal richTextBox As RichTextBox, ByVal print As Boolean, _
                              ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                              ByVal charFrom As Integer, ByVal charTo As Integer) As Integer
        Dim hdc As IntPtr = e.Graphics.GetHdc()
        Dim result As Integer

        Try
            result = FormatRange(richTextBox, print, hdc, _
                                        e.MarginBounds, e.PageBounds, _
                                        charFrom, charTo)
        Finally
            e.Graphics.ReleaseHdc(hdc)
        End Try

        ' Where the rich edit control formats nothing (Mono's user32 answers 0 and draws
        ' nothing), the text is printed as plain text.
        If result > charFrom OrElse charFrom >= charTo Then Return result
        Return FormatRange(richTextBox, print, e.Graphics, e.MarginBounds, e.PageBounds, charFrom, charTo)
    End Function

    Private Declare Auto Function SendMessage Lib "user32.dll" _
        (ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As Int32, _
        ByVal lParam As IntPtr) As Int32

    ''' <summary>
    ''' Formats a range of the contents of the RichTextBox to the graphics 
    ''' device including the specified printer Hdc in it. 
    ''' </summary>
    ''' <param name="hdc"> Specifies the graphics object from the PrintDocument you are using. </param>
    ''' <param name="margin">This rectangle represents the area of the page (bounded by the printer margins) 
    ''' where the text can be placed</param>
    ''' <param name="page">This rectangle represents the area of the page
    ''' where the text can be placed, including the non-printable margins of the page. 
    ''' e.PageBounds gets the size of the page, without taking the printer margins into consideration.
    ''' </param>
    ''' <param name="charFrom"> Specifies the zero-based character index 
    ''' within the RichTextBox control to start formatting.</param>
    ''' <param name="charTo"> Specifies the zero-based character index 
    ''' within the RichTextBox control to stop formatting.</param>
    ''' <returns>Returns the specified index of the character after 
    ''' the last formatted character.</returns>
    Private Function FormatRange(ByVal richTextBox As RichTextBox, ByVal print As Boolean, _
                                ByVal hdc As System.IntPtr, _
                                ByVal margin As System.Drawing.Rectangle, _
                                ByVal page As System.Drawing.Rectangle, _
                                ByVal charFrom As Integer, ByVal charTo As Integer) As Integer
        Dim charRange As STRUCT_CHARRANGE
        With charRange
            .cpMin = charFrom
            .cpMax = charTo
        End With

        Dim fmtRange As STRUCT_FORMATRANGE
        Dim renderInfoPtr As System.IntPtr
        Dim rectMargin As STRUCT_RECT
        With rectMargin
            .top = HundredthInchToTwips(margin.Top)
            .bottom = HundredthInchToTwips(margin.Bottom)
            .left = HundredthInchToTwips(margin.Left)
            .right = HundredthInchToTwips(margin.Right)
        End With

        Dim rectPage As STRUCT_RECT
        With rectPage
            .top = HundredthInchToTwips(page.Top)
            .bottom = HundredthInchToTwips(page.Bottom)
            .left = HundredthInchToTwips(page.Left)
            .right = HundredthInchToTwips(page.Right)
        End With

        With fmtRange
            .chrg = charRange
            .hdc = hdc
            ' Measuring and drawing use the same DC, so line breaks match what is printed.
            .hdcTarget = hdc
            .rc = rectMargin
            .rcPage = rectPage
        End With

        Dim result, printMode As Integer
        If print Then
            ' EM_FORMATRANGE draws when wParam is non-zero and only measures when it is 0.
            printMode = 1
        Else
            printMode = 0
        End If

        'Copy the STRUCT_fmtRange structure to a pre-allocated block 
        'of unmanaged memory
        renderInfoPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(fmtRange))
        ' The control reads the structure only during SendMessage, so the block can be freed
        ' right after the call returns.
        System.Runtime.InteropServices.Marshal.StructureToPtr(fmtRange, renderInfoPtr, False)

        'Send the Windows message EM_FORMATRANGE to the RichTextBox
        result = SendMessage(richTextBox.Handle, EM_FORMATRANGE, printMode, renderInfoPtr)

        'Release the COM memory and eliminate the IntPtr reference, otherwise we're out of RAM!
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(renderInfoPtr)

        Return result
    End Function

    ''' <summary>
    ''' Frees the cached data from a rich edit control after a EM_FORMATRANGE message is sent. 
    ''' </summary>
    Private Sub FormatRangeDone(ByVal richTextBox As RichTextBox)
        Dim IParam As New IntPtr(0)

        ' A null lParam tells the control to drop the layout data cached by earlier
        ' EM_FORMATRANGE calls.
        SendMessage(richTextBox.Handle, EM_FORMATRANGE, 0, IParam)
    End Sub

    ''' <summary>
    ''' The plain-text fallback of the rich edit print: lays the text from charFrom to charTo
    ''' out in the control's font in the margin rectangle of g, and returns the index after the
    ''' last character that fits.
    ''' </summary>
    Private Function FormatRange(ByVal richTextBox As RichTextBox, ByVal print As Boolean, _
                                ByVal g As System.Drawing.Graphics, _
                                ByVal margin As System.Drawing.Rectangle, _
                                ByVal page As System.Drawing.Rectangle, _
                                ByVal charFrom As Integer, ByVal charTo As Integer) As Integer
        ' The text is laid out by GDI+ in the control's font, with word wrap, in the margin
        ' rectangle (page units of the graphics, hundredths of an inch for a printer).
        Dim text As String = richTextBox.Text.Substring(charFrom, charTo - charFrom)
        Dim charsFitted, linesFilled As Integer
        Using format As New StringFormat(StringFormat.GenericTypographic)
            g.MeasureString(text, richTextBox.Font, New SizeF(margin.Width, margin.Height), format, charsFitted, linesFilled)
            If print Then
                g.DrawString(text.Substring(0, charsFitted), richTextBox.Font, Brushes.Black, margin, format)
            End If
        End Using
        Return charFrom + charsFitted
    End Function

    ''' <summary>
    ''' Substitutes all the variables (variables between $( ) ) in the report with
    ''' the value they have in the result file loaded in the batch evaluator. If the variable
    ''' does not appear in the result file a [#NA] is put instead of the variable.
    ''' <remarks>If the BatchEvaluator has not been run then we will get the default 
    ''' value of the variables.</remarks>
    ''' </summary>
    Private Sub SubstituteAllVariables(ByVal evaluator As BatchEvaluator)
        _missingVaraibles.Clear()

        Dim firstIndex As Integer
        Dim secondIndex As Integer
        Dim currentValue As VariableValue
        Dim variableName As String
        Dim variableBaseFont As Font


        ' Each pass searches again from the start for "$(". That works because every
        ' placeholder found is replaced with its value. An unclosed "$(" or a missing ")" ends
        ' the loop and leaves the remaining text as it is.
        Do
            firstIndex = _richTextBox.Find("$(")
            If firstIndex = -1 Then Exit Do

            ' "$(" is selected (Mono's Find does not select what it finds), so this is the
            ' font at the start of the placeholder.
            _richTextBox.Select(firstIndex, 2)
            variableBaseFont = _richTextBox.SelectionFont

            secondIndex = _richTextBox.Find(")", firstIndex, RichTextBoxFinds.None)
            If secondIndex = -1 Then Exit Do

            ' Formats such as $(1+(1-2)) are allowed. That is, brackets can go in pairs, but cannot open or close unpaired.
            'If the variable name contains opening brackets, the following closing backet
            ' can be a part of the name
            Dim brace As Integer = _richTextBox.Find("(", firstIndex + 2, RichTextBoxFinds.None)
            ' Only one extra level of brackets is followed. In "$(1+(1-2))" the first ")"
            ' closes "(1-2", so the end moves to the next ")" and the name becomes "1+(1-2)".
            If brace <> -1 AndAlso secondIndex > brace Then
                secondIndex = _richTextBox.Find(")", secondIndex + 1, RichTextBoxFinds.None)
                If secondIndex = -1 Then Exit Do
            End If

            _richTextBox.Select(firstIndex + 2, secondIndex - firstIndex - 2)
            variableName = _richTextBox.SelectedText

            ' Names are looked up as written between the brackets. A name with no value is
            ' recorded as missing and printed as "#NA".
            If evaluator.FormattedVariableValues.Contains(variableName) Then
                _usedVaraibles(variableName) = firstIndex
                currentValue = CType(evaluator.FormattedVariableValues(variableName), VariableValue)
            Else
                ' Case-insensitive keys, so names that differ only in case count once. The
                ' value is the index of the last occurrence.
                _missingVaraibles(variableName) = firstIndex

                currentValue = New VariableValue(variableName, "#NA", False)
            End If

            'Once we have the variable and its correct value we replace the variable 
            'name with its value
            _richTextBox.Select(firstIndex, secondIndex - firstIndex + 1)
            ' A fixed-font value keeps the placeholder's size and its bold, italic, strikeout
            ' and underline styles. Only the face changes, to Courier New.
            If currentValue.UseFixedFont Then
                With variableBaseFont
                    Dim style As FontStyle = FontStyle.Regular
                    If .Bold Then style = style Or FontStyle.Bold
                    If .Italic Then style = style Or FontStyle.Italic
                    If .Strikeout Then style = style Or FontStyle.Strikeout
                    If .Underline Then style = style Or FontStyle.Underline

                    variableBaseFont = New Font("Courier New", .SizeInPoints, style)
                End With

                _richTextBox.SelectionFont = variableBaseFont
            End If
            _richTextBox.SelectedText = currentValue.Value

        Loop
    End Sub

    ''' <summary>
    ''' Searches for the "#New Page" strings (indicating where a page break should
    ''' occur) into the rtf text, removes them and add the text between the page breaks
    ''' to the Pages collection. 
    ''' </summary>
    Private Sub InsertPageBreaks()
        Dim lastIndex As Integer, pageStartIndex As Integer
        Dim newLineIndex As Integer

        Dim dashFont As New Font("Courier New", 8, FontStyle.Bold)
        'The dashes character used in the page breaks are gray. This colour will be used
        'for changing the font color of the dashes so they don't appear in the printing.
        Dim pageBreakString As String = PARAGRAPH_MARK & PAGEBREAK_STRING & PARAGRAPH_MARK

        ' first construct the _rtfPages Collection
        Dim orginalRtfText As New RichTextBox
        orginalRtfText.Rtf = _richTextBox.Rtf
        _rtfPages.Clear()

        With orginalRtfText
            lastIndex = .Find(PARAGRAPH_MARK & "#New Page")
            While lastIndex >= 0
                ' The "\r#New Page" match is selected and deleted. What lies before it is then
                ' taken as the page.
                .Select(lastIndex, PARAGRAPH_MARK.Length + 9)
                .SelectedText = ""
                .Select(0, lastIndex)
                _rtfPages.Add(FixBuggyRtf(.SelectedRtf))

                ' Skips the rest of the marker line up to and including its carriage return.
                ' If no carriage return follows, only the page text before the marker is
                ' removed.
                pageStartIndex = .Find(PARAGRAPH_MARK, lastIndex, RichTextBoxFinds.None)
                If pageStartIndex <> -1 Then lastIndex = pageStartIndex + 1

                .Select(0, lastIndex)
                .SelectedText = ""

                lastIndex = .Find(PARAGRAPH_MARK & "#New Page")
            End While
            'Adds the last page.
            _rtfPages.Add(FixBuggyRtf(.Rtf))
        End With

        ' then do the page insertion
        With _richTextBox
            'Replaces all the page break instructions ("\r#New Page") with a line 
            'of dots so the user can see them on the screen.
            'The _rtfPages have to be built before modifying the richTextBox
            newLineIndex = .Find(PARAGRAPH_MARK & "#New Page")
            While newLineIndex >= 0
                .Select(newLineIndex, PARAGRAPH_MARK.Length + 9)
                ' The dotted line is left in the shown and saved text. InitializeRTFPages
                ' splits on carriage return plus PAGEBREAK_STRING, so a saved report can be
                ' reloaded into the same pages.
                .SelectedText = pageBreakString
                .Select(newLineIndex, pageBreakString.Length)
                .SelectionFont = dashFont
                .SelectionColor = Color.Gray
                'Find the next occurrence of the string
                newLineIndex = .Find(PARAGRAPH_MARK & "#New Page")
            End While
        End With

        dashFont.Dispose()


    End Sub

    ''' <summary>
    ''' Splits text that already holds dotted page-break lines, such as RtfText or a saved
    ''' report, into _rtfPages. It substitutes nothing.
    ''' </summary>
    Private Sub InitializeRTFPages(ByVal rtfText As String)
        Dim lastIndex As Integer, pageStartIndex As Integer
        Dim pageBreakString As String = PARAGRAPH_MARK & PAGEBREAK_STRING
        Dim tempRichTextBox As New RichTextBox

        tempRichTextBox.Rtf = rtfText
        _rtfPages.Clear()

        With tempRichTextBox
            lastIndex = .Find(pageBreakString)
            While lastIndex >= 0
                .Select(lastIndex, pageBreakString.Length)
                .SelectedText = ""
                .Select(0, lastIndex)
                _rtfPages.Add(FixBuggyRtf(.SelectedRtf))

                pageStartIndex = .Find(PARAGRAPH_MARK, lastIndex + 1, RichTextBoxFinds.None)
                If pageStartIndex <> -1 Then lastIndex = pageStartIndex + 1

                .Select(0, lastIndex)
                .SelectedText = ""

                lastIndex = .Find(pageBreakString)
            End While
            'Adds the last page.
            _rtfPages.Add(FixBuggyRtf(.Rtf))
        End With
    End Sub

    Private _hardMarginX As Integer, _hardMarginY As Integer

    Private Const WM_USER As Int32 = &H400
    ''' <summary>
    ''' &amp;H400 + 57 = &amp;H439.
    ''' </summary>
    Private Const EM_FORMATRANGE As Int32 = WM_USER + 57
    ''' <summary>
    ''' Sequential layout and this field order must match the native structures that
    ''' EM_FORMATRANGE reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure STRUCT_CHARRANGE
        Public cpMin As Int32 'First character of range (0 for start of doc) 
        Public cpMax As Int32 'Last character of range (-1 for end of doc) 
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure STRUCT_RECT
        Public left As Int32
        Public top As Int32
        Public right As Int32
        Public bottom As Int32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure STRUCT_FORMATRANGE
        Public hdc As IntPtr 'Actual DC to draw on 
        Public hdcTarget As IntPtr 'Target DC used to determine text formatting 
        Public rc As STRUCT_RECT 'Region of DC to draw to (in twips) 
        Public rcPage As STRUCT_RECT 'Region of the whole DC (page size) (in twips)
        Public chrg As STRUCT_CHARRANGE 'Range of text to draw (see earlier declaration) 
    End Structure

    ''' <summary>
    ''' Prints the header for a given page of the report.
    ''' </summary>
    ''' <param name="e">Contains information of the PrintDocument's page.</param>
    Private Sub PrintHeader(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center

        ' The header fills the space from the page top down to the top margin. Its width is
        ' reduced by both hardware margins so the title is centred in the printable area.
        Dim headerRect As New RectangleF( _
                e.PageBounds.Left, _
                e.PageBounds.Top, _
                e.PageBounds.Width - _hardMarginX * 2, _
                e.MarginBounds.Top - e.PageBounds.Top)

        'Prints the title at the top of the page.
        Dim headerFont As New Font("Times New Roman", 8, FontStyle.Regular)
        e.Graphics.DrawString(_title, headerFont, Brushes.Black, headerRect, format)
        headerFont.Dispose()
        format.Dispose()

    End Sub

    ''' <summary>
    ''' Prints the foot of a given page of the report.
    ''' </summary>
    ''' <param name="e">Contains information of the PrintDocument's page.</param>
    ''' <param name="pageNumber">The page number.</param>
    Private Sub PrintFooter(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                            ByVal pageNumber As Integer)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center

        ' The footer runs from the bottom margin downward, with its height reduced by the
        ' hardware margin.
        Dim footerRect As New RectangleF( _
                e.PageBounds.Left, _
                e.MarginBounds.Bottom, _
                e.PageBounds.Width - _hardMarginX * 2, _
                e.PageSettings.Margins.Bottom - _hardMarginY)

        'Prints the page number at the bottom of the page.
        Dim footerFont As New Font("Times New Roman", 8, FontStyle.Regular)
        Dim numPages As Integer

        If Not _printPages Is Nothing Then
            numPages = _printPages.Count
        Else
            numPages = _rtfPages.Count
        End If

        ' For example, "Page: 3(7)" is page 3 of 7.
        e.Graphics.DrawString("Page: " & pageNumber.ToString & "(" & numPages & ")", footerFont, Brushes.Black, footerRect, format)
        footerFont.Dispose()
        format.Dispose()

    End Sub

    ''' <summary>
    ''' Trailing NUL, CR and LF characters are removed from every RTF string this class stores
    ''' or returns.
    ''' </summary>
    Private Function FixBuggyRtf(ByVal rtf As String) As String
        Static bugSensitiveTrimChars() As Char = {Chr(0), ControlChars.Cr, ControlChars.Lf}
        Return rtf.TrimEnd(bugSensitiveTrimChars)
    End Function

    Private Sub SetupPrintingMargins(ByVal printDocument As System.Drawing.Printing.PrintDocument)
        ' A preview has no unprintable edge, so the hardware margins are 0.
        If printDocument.PrintController.IsPreview Then
            _hardMarginX = 0
            _hardMarginY = 0
        Else
            _hardMarginX = CInt(printDocument.DefaultPageSettings.HardMarginX)
            _hardMarginY = CInt(printDocument.DefaultPageSettings.HardMarginY)
        End If

        ' PrintDocument coordinates start at the printable area. So the hardware margin is
        ' taken off the left and top margins and added to the right and bottom ones. For
        ' example, left 100 with a hard margin of 25 becomes 75. Max keeps every margin at 0
        ' or above.
        printDocument.DefaultPageSettings.Margins.Left = System.Math.Max(_printingMargins.Left - _hardMarginX, 0)
        printDocument.DefaultPageSettings.Margins.Right = System.Math.Max(_printingMargins.Right + _hardMarginX, 0)
        printDocument.DefaultPageSettings.Margins.Top = System.Math.Max(_printingMargins.Top - _hardMarginY, 0)
        printDocument.DefaultPageSettings.Margins.Bottom = System.Math.Max(_printingMargins.Bottom + _hardMarginY, 0)
    End Sub

#Region "Printing PrintDocument private methods"

    Private Sub _printDocument_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles _printDocument.BeginPrint
        If _printFromPage <> ALLPAGES Then
            _printPageNumber = _printFromPage
        Else
            _printPageNumber = 1
        End If
    End Sub

    ''' <summary>
    ''' The first page event of each print job splits the logical pages into printer pages that
    ''' fit the current paper and margins. The result is kept in _printPages until EndPrint, so
    ''' PrintPage and the footer count printer pages while a job runs.
    ''' </summary>
    Private Sub _printDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles _printDocument.PrintPage
        If _printPages Is Nothing Then
            _printPages = Me.GetPrinterPages(e.Graphics, e.MarginBounds, e.PageBounds)
        End If

        If _printPageNumber <= _printPages.Count Then
            PrintPage(e, _printPageNumber)
        End If

        If _printToPage <> ALLPAGES Then
            ' With a range of 2 to 3 over 5 pages, the check after page 2 gives 3 > 2 and 5 >
            ' 2, so printing continues. After page 3 it gives 3 > 3, which is False, so
            ' printing stops. The job also stops at the last printer page, whatever ToPage
            ' says.
            e.HasMorePages = _printToPage > _printPageNumber AndAlso _printPages.Count > _printPageNumber
        Else
            e.HasMorePages = _printPages.Count > _printPageNumber
        End If
        _printPageNumber += 1
    End Sub

    ''' <summary>
    ''' Clearing this makes the next job paginate again for its own printer. It also makes
    ''' PrintPage and the footer fall back to the logical pages.
    ''' </summary>
    Private Sub _printDocument_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles _printDocument.EndPrint
        _printPages = Nothing
    End Sub

#End Region


#End Region

#End Region

End Class

#End Region

#Region "RTFReportException class"

''' <summary>
''' Represents errors that occur when building or using a report.
''' </summary>
Public Class RTFReportException
    Inherits SolratoException

    Public Sub New(ByVal type As RTFReportExceptionType)
        MyBase.New(type.ToString())
    End Sub

    Public Sub New(ByVal type As RTFReportExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString(), exception)
    End Sub

    Public Sub New(ByVal type As RTFReportExceptionType, ByVal ParamArray arguments() As String)
        MyBase.New(type.ToString(), arguments)
    End Sub

    Public Sub New(ByVal type As RTFReportExceptionType, ByVal arguments() As String, ByVal ex As Exception)
        MyBase.New(type.ToString(), arguments, ex)
    End Sub

    Public ReadOnly Property Type() As RTFReportExceptionType
        Get
            ' The constructors pass type.ToString() to the base class, so the string parses
            ' back to the same enum value.
            Return CType([Enum].Parse(GetType(RTFReportExceptionType), MyBase.Type, True), RTFReportExceptionType)
        End Get
    End Property

End Class

#End Region
