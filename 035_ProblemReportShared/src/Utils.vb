' Shared helpers that turn a problem report dataset into indented text, wrap and page that text
' for printing, scan streams and ini files for keywords and keys, and load the wizard's XML
' configuration. GetFormattedInfo produces the text that HandlePrint stores in shared fields on
' the first page event. LinesInText sizes that text into pages, and GetFromLineToLine cuts out
' each page's slice using the same wrapping rule. The configuration dataset is created on first
' access through ConfigurationItems or ConfigurationDs and then kept for the life of the process.
' GetFormattedInfo itself reads ConfigurationItems, so formatting a report can trigger that first
' load.
Option Strict On

Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Text
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Reflection

Public NotInheritable Class Utils

    Private Sub New()
        'All members are shared
    End Sub

    ''' <summary>
    ''' Builds a header with the wizard version and creation date. Then, for each information type,
    ''' it adds a class heading, each item indented by one tab, and each sub-item indented by two
    ''' tabs. At least one HeaderInfo row is required, since row 0 is read unconditionally.
    ''' </summary>
    Public Shared Function GetFormattedInfo(ByVal problemReportDs As ProblemReportDs, ByVal showEverything As Boolean) As String
        'Returns required info formated for easy reading (by customer or service engineer)
        Dim formattedText As StringBuilder = New StringBuilder
        ' Local variable that hides the vbCrLf constant, so inside this function vbCrLf means
        ' Environment.NewLine.
        Dim vbCrLf As String = System.Environment.NewLine
        Dim tab As String = vbTab

        With problemReportDs.HeaderInfo(0)
            formattedText.AppendLine("Software Problem Report Wizard version: " & .WizardVersion)
            formattedText.AppendLine("Creation date: " & .ReportDate.ToLongDateString & ", " & .ReportDate.ToLongTimeString)
        End With
        Try
            ' The include test does not depend on the row. When neither PreviewSilentInfoTypes nor
            ' showEverything is set, every type is skipped and only the two header lines are
            ' returned.
            For Each infoTypeRow As ProblemReportDs.InformationTypeRow In problemReportDs.InformationType
                '!!! We only include rows with Info type Notify or Silent when in preview mode
                '!!! and we want to show them
                If ConfigurationItems.PreviewSilentInfoTypes Or showEverything Then
                    formattedText.AppendLine(vbCrLf & infoTypeRow.InformationClass & ":")
                    For Each informationItemRow As ProblemReportDs.InformationItemRow In infoTypeRow.GetInformationItemRows
                        Try
                            formattedText.Append(tab & informationItemRow.Name)
                            ' An empty value prints the name alone: Name OS with Value Windows
                            ' gives a tab then OS: Windows, while an empty Value gives just a tab
                            ' then OS.
                            If informationItemRow.Value.Length > 0 Then
                                formattedText.Append(": " + informationItemRow.Value)

                            End If
                            formattedText.Append(vbCrLf)
                            ' Sub-items always print the name, a colon and the value, even when
                            ' the value is empty.
                            For Each subItem As ProblemReportDs.SubItemRow In informationItemRow.GetSubItemRows
                                formattedText.AppendLine(tab & tab & subItem.Name & ": " & subItem.Value)
                            Next
                        Catch ex As Exception
                            ' Throw without an argument rethrows the same exception with its
                            ' original stack trace.
                            Throw
                        End Try


                    Next
                End If
            Next
        Catch ex As Exception
            Throw
        End Try

        GetFormattedInfo = formattedText.ToString
    End Function
    ''' <summary>
    ''' Counts display lines by walking the string one character at a time. A line ends at the first
    ''' character equal to the first character of Environment.NewLine, or once maxNoOfCharsPerLine
    ''' characters have been taken. Empty text gives 0, and a limit of 0 or less makes each
    ''' character count as its own line.
    ''' </summary>
    Public Shared Function LinesInText(ByVal theText As String, _
                        ByVal maxNoOfCharsPerLine As Integer) As Integer

        'Returns number of lines in theText based on maximum number of characters per line
        Dim nrOfLines As Integer = 0
        Dim currentCharInLine As Integer = 0

        While theText.Length > 0
            'Move pointer one forward end count the fact that we pass this character 
            While theText.Length > 0 AndAlso AscW(theText.Substring(0, 1)) <> AscW(System.Environment.NewLine) AndAlso currentCharInLine < maxNoOfCharsPerLine
                theText = theText.Remove(0, 1)
                currentCharInLine = currentCharInLine + 1
            End While
            ' The character the inner scan stopped on is consumed here: either the break character
            ' or, after a full-width line, the next character. Example: abcdef with a limit of 3
            ' takes abc, drops d, then takes ef, giving 2 lines.
            If theText.Length > 0 Then theText = theText.Remove(0, 1)
            currentCharInLine = 0
            nrOfLines += 1
        End While
        Return nrOfLines
    End Function
    ''' <summary>
    ''' Returns the characters of wrapped lines startLine up to but not including endLine, counted
    ''' from 0. It uses the same wrapping rule as LinesInText, so HandlePrint's page slices match
    ''' its page count.
    ''' </summary>
    Public Shared Function GetFromLineToLine(ByVal theText As String, ByVal startLine As Integer, ByVal endLine As Integer, ByVal maxNoOfCharsPerLine As Integer) As String
        'Returns string which holds the info between linemarks startLine & endLine given a max no of chars per line
        Dim nrOfLines As Integer = 0
        Dim result As New StringBuilder
        Dim currentCharInLine As Integer = 0

        'First move pointer to startOfLine
        While theText.Length > 0 AndAlso nrOfLines < startLine
            'Move pointer one forward end count the fact that we pass this character 
            While theText.Length > 0 AndAlso AscW(theText.Substring(0, 1)) <> AscW(System.Environment.NewLine) AndAlso currentCharInLine < maxNoOfCharsPerLine
                theText = theText.Remove(0, 1)
                currentCharInLine = currentCharInLine + 1
            End While
            ' In this skip phase the stopping character is dropped only while more than one
            ' character remains, so a lone final character is left for the copy phase.
            If theText.Length > 1 Then theText = theText.Remove(0, 1)
            currentCharInLine = 0
            nrOfLines += 1
        End While

        'Now get chars to the specified line
        While theText.Length > 0 AndAlso nrOfLines < endLine
            ' Copy phase: currentCharInLine is already 0 here, so the first copied line gets the
            ' full width.
            While theText.Length > 0 AndAlso AscW(theText.Substring(0, 1)) <> AscW(System.Environment.NewLine) AndAlso currentCharInLine < maxNoOfCharsPerLine
                result.Append(theText.Substring(0, 1))
                theText = theText.Remove(0, 1)
                currentCharInLine = currentCharInLine + 1
            End While
            ' The stopping character is copied too, so line breaks survive into the printed slice.
            If theText.Length > 0 Then
                result.Append(theText.Substring(0, 1))
                theText = theText.Remove(0, 1)
            End If
            nrOfLines += 1
            currentCharInLine = 0
        End While

        Return result.ToString


    End Function

    'Keep the items below in memory as long as we print
    Private Shared _totalNoOfPages As Integer
    ''' <summary>
    ''' Set together with _totalNoOfPages on the first page event and reused for every later page of
    ''' the same job; a zero page total marks the start of a new job.
    ''' </summary>
    Private Shared _textToPrint As String
    ''' <summary>
    ''' Page being printed, 1-based after the increment in HandlePrint and reset to 0 when the job
    ''' ends.
    ''' </summary>
    Private Shared _pageNo As Integer

    'Handle printing
    Public Shared Sub HandlePrint(ByVal e As PrintPageEventArgs, ByVal thePrinter As PrintDocument, ByVal theFont As Font, ByVal theProblemReport As ProblemReportDs, ByVal showEverything As Boolean)
        'This sub does the actual printing

        'Get printing area
        Dim bounds As RectangleF = thePrinter.PrinterSettings.DefaultPageSettings.PrintableArea
        ' Characters per line are estimated as printable width divided by the font's point size.
        ' Lines per page are estimated as printable height divided by the font's line height plus
        ' one. The area comes from the printer's default page settings, not from e.
        Dim maxNoOfCharsPerLine As Integer = CInt(bounds.Width / theFont.SizeInPoints)
        Dim maxNoOfLinesPerPage As Integer = CInt(bounds.Height / (theFont.Height + 1))

        Dim textToPrintStartlineNo, textToPrintEndlineNo As Integer
        Using printingArea As New SolidBrush(Color.Black)

            'First time, initialize shared vars (parameters in memory)
            If _totalNoOfPages = 0 Then
                _textToPrint = GetFormattedInfo(theProblemReport, showEverything)
                ' The page count is the truncated quotient of lines by lines per page, plus one;
                ' for example, 120 lines at 50 per page gives 2 + 1 = 3 pages.
                _totalNoOfPages = CInt(CDec(Decimal.Truncate(CDec(CDbl(LinesInText(GetFormattedInfo(theProblemReport, showEverything), maxNoOfCharsPerLine)) / CDbl(maxNoOfLinesPerPage))))) + 1
            End If

            _pageNo = _pageNo + 1
            ' HasMorePages stays True so the PrintDocument raises another PrintPage event, until
            ' the last page sets it to False below.
            e.HasMorePages = True 'We are still printing
            textToPrintStartlineNo = (_pageNo - 1) * maxNoOfLinesPerPage
            textToPrintEndlineNo = _pageNo * maxNoOfLinesPerPage

            e.Graphics.DrawString(GetFromLineToLine(_textToPrint, textToPrintStartlineNo, textToPrintEndlineNo, maxNoOfCharsPerLine), theFont, printingArea, bounds)
            ' The page label is drawn 60 units left of the printable width, at the top edge of the
            ' printable area.
            e.Graphics.DrawString("Page " & _pageNo & "/" & _totalNoOfPages, theFont, printingArea, bounds.Width - 60, bounds.Y)


            ' Resetting the shared fields lets the next print job start from page 1 and format the
            ' report again.
            If _pageNo >= _totalNoOfPages Then 'Printed all pages.. Finnished printing, so reset shared stuff
                e.HasMorePages = False
                _pageNo = 0
                _totalNoOfPages = 0
                _textToPrint = ""

            End If
        End Using
    End Sub
    ''' <summary>
    ''' Strips one trailing backslash and returns the text after the last backslash, so
    ''' C:\Data\Logs\ gives Logs. A string with no backslash is returned whole, because LastIndexOf
    ''' gives -1. Nothing returns a fixed message instead of throwing.
    ''' </summary>
    Public Shared Function GetLastPartOfPathOrFileName(ByVal thePathOrfile As String) As String
        'Returns the actual file-, or folder name
        If Not thePathOrfile Is Nothing Then
            If thePathOrfile.EndsWith("\") Then
                thePathOrfile = thePathOrfile.Substring(0, thePathOrfile.Length - 1)
            End If
            Return thePathOrfile.Substring(thePathOrfile.LastIndexOf("\") + 1)
        Else
            Return "No path or file passed"
        End If
    End Function

    ''' <summary>
    ''' Advances the reader to just past the next occurrence of keyWord, or to the end of the stream
    ''' if the keyword is absent. theWord holds a recent tail that is still a prefix of keyWord; on
    ''' a mismatch, leading characters are dropped until it is a prefix again. Example: keyWord abc
    ''' over aabc reads a, then aa shrinks to a, then ab, then abc and stops. An empty keyWord
    ''' matches at once and reads nothing.
    ''' </summary>
    Public Shared Sub MovePointerToFirstIndexAfterNextOccurenceOfKeyword(ByVal keyWord As String, ByVal theStream As StreamReader)
        Dim theWord As String = ""

        While theWord <> keyWord And theStream.Peek >= 0
            theWord = theWord & CChar(ChrW(theStream.Read))
            While theWord.Length > 0 AndAlso theWord <> keyWord.Substring(0, theWord.Length)
                theWord = theWord.Substring(1)
            End While
        End While
    End Sub

    ''' <summary>
    ''' Reads characters up to but not including the first stop character, which stays unread for
    ''' the caller. Reading also stops at end of stream, where Peek is -1, and at a NUL character,
    ''' because Peek must be greater than 0.
    ''' </summary>
    Public Shared Function GetStringFromCurrentPointerToStopChar(ByVal stopChars As Char(), ByVal theStream As StreamReader) As String
        Dim stopCharsArrayList As New ArrayList(stopChars)
        Dim result As New StringBuilder()

        While Not stopCharsArrayList.Contains(ChrW(theStream.Peek)) And theStream.Peek > 0
            result.Append(CStr(ChrW(theStream.Read)))
        End While

        Return result.ToString()
    End Function

    ''---------------------------------------------------------------------------------------
    '' Procedure:      Utils.GetIniFileKey
    '' Description:    Gets a key-value from an ini-file, or a default value if the key isn't present in the file
    ''                 If a file was detected on the previous run, the ini-file won't exist by now
    ''                 It is the responsibility of this function to return the default value the next time too
    ''---------------------------------------------------------------------------------------
    Public Shared Function GetIniFileKey(ByVal fileName As String, _
                                         ByVal sectionName As String, _
                                         ByVal keyName As String, _
                                         ByVal defaultValue As String) As String
        ' Any failure, including a missing or locked file, ends in defaultValue, so no exception
        ' leaves this function.
        Try
            Dim lReader As New StreamReader(System.IO.File.Open(fileName, FileMode.Open, FileAccess.Read))
            Try
                ' Search for section block
                Dim section As String = "[" & sectionName.ToUpper & "]"
                Dim line As String
                ' Section headers match case-insensitively but must start at the first column,
                ' because the untrimmed line is tested. A section missing from the file returns
                ' defaultValue.
                Do
                    line = lReader.ReadLine
                    If line Is Nothing Then Return defaultValue
                Loop While Not line.ToUpper.StartsWith(section)

                ' Search for key in section
                Dim key As String = keyName.ToUpper
                Do
                    line = lReader.ReadLine
                    ' A line starting with [ ends the section, so a key is only taken from its own
                    ' section.
                    If line Is Nothing OrElse line.StartsWith("[") Then Return defaultValue 'End of section
                    ' A key matches only when the trimmed text after the key name starts with =.
                    ' For key Log, the line log = C:\temp yields C:\temp, while Logfile=x is
                    ' skipped.
                    If line.Trim.ToUpper.StartsWith(key) Then
                        line = line.Trim.Substring(key.Length).Trim
                        If line.StartsWith("=") Then Exit Do 'Match
                    End If
                Loop

                ' Return value
                Return line.Substring(1).Trim
            Catch ex As Exception
                Return defaultValue
            Finally
                ' The reader and its file stream are closed on every path, including the early
                ' Return statements.
                lReader.Close()
            End Try

        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the other argument when one is Nothing, and returns file1 when both have the same
    ''' last write time.
    ''' </summary>
    Public Shared Function GetMostRecentlyChangedFile(ByVal file1 As String, ByVal file2 As String) As String
        'Finds the most recently modified of two files and returns the full pathname
        If file1 Is Nothing Then
            Return file2
        ElseIf file2 Is Nothing Then
            Return file1
        ElseIf File.GetLastWriteTime(file1) >= File.GetLastWriteTime(file2) Then
            Return file1
        Else
            Return file2
        End If

    End Function
    '--- Configuration handling
    Private Shared _configDs As Configuration

    ''' <summary>
    ''' Returns the first ConfigItems row, or Nothing when the table is empty. The first access may
    ''' show dialogs or throw through InitConfigurationDs.
    ''' </summary>
    Public Shared ReadOnly Property ConfigurationItems() As Configuration.ConfigItemsRow
        Get
            Dim configRow As Configuration.ConfigItemsRow = Nothing
            InitConfigurationDs()
            If _configDs.ConfigItems.Rows.Count > 0 Then
                configRow = ConfigurationDs.ConfigItems(0)
            End If

            Return configRow
        End Get
    End Property

    Public Shared ReadOnly Property ConfigurationDs() As Configuration
        Get
            InitConfigurationDs()
            Return _configDs
        End Get
    End Property

    ''' <summary>
    ''' A new Icon is built from the embedded resource on each access, so each caller gets its own
    ''' instance.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationIcon() As Icon
        Get
            Return New Icon(Assembly.GetExecutingAssembly.GetManifestResourceStream("ProblemReportShared.ProblemReport.ico"))
        End Get
    End Property


    ''' <summary>
    ''' Creates the configuration dataset on first use and keeps it. If the file exists it is read;
    ''' on a read error the user can either delete and recreate it or end the wizard. If the file is
    ''' then absent, the user chooses between writing defaults next to the executable and ending
    ''' with ProblemReportException.
    ''' </summary>
    Private Shared Sub InitConfigurationDs()

        Dim configFile As String = Path.Combine(Application.StartupPath, "ProblemReport.config")
        Dim wasCorrupt As Boolean = False
        ' Shared tail for both prompts, appended after the specific reason.
        Dim answer As String = System.Environment.NewLine & "The Wizard can not continue without a functioning configuration file." & _
            System.Environment.NewLine & "You may either let the Problem Report Wizard create a new configuraiton file with default contents or try to restore the file yourself." & _
            System.Environment.NewLine & System.Environment.NewLine & "Proceed to let the Wizard create a new default configuration file ?"
        Dim caption As String = "Software Problem Report Wizard"
        If _configDs Is Nothing Then
            _configDs = New Configuration

            If System.IO.File.Exists(configFile) Then
                Try
                    _configDs.ReadXml(configFile)
                Catch ex As Exception
                    If MessageBox.Show("The configuration file can not be read and is probably corrupt." & answer, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                        System.IO.File.Delete(configFile)
                        wasCorrupt = True
                    Else
                        Throw New ProblemReportException("Problem Report Wizard terminated because Configuration file was corrupt and not recreated.", True, ex)
                    End If
                End Try
            End If

            If Not System.IO.File.Exists(configFile) Then
                ' OrElse short-circuits, so after a corrupt file was deleted the not-found
                ' question is not asked a second time.
                If wasCorrupt OrElse _
                    MessageBox.Show("The configuration file can not found." & answer, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) _
                    = DialogResult.Yes Then
                    Dim vbCrLf As String = System.Environment.NewLine

                    ' The settings row is created first because the reproducibility and rating
                    ' rows below take it as their parent row.
                    Dim config As Configuration.ConfigItemsRow = _configDs.ConfigItems.AddConfigItemsRow( _
                        "Welcome to the Problem Report Wizard!", _
                        "This wizard will help you provide us with useful information to solve your problem. Some information is provided by the user, while technical information about the system is retrieved automatically.", _
                        "Before entering this wizard, consider the following:", _
                        "Try to reproduce the problem.", _
                        "Restart your system to see if the problem persists.", _
                        "Were any other programs running when the problem occurred?", _
                        "You are almost done...", _
                        "Please save the problem report." & vbCrLf & vbCrLf & "You may preview or print the report if you wish.", _
                        "You have now completed the " & "Problem Report Wizard!", _
                        "Your information is saved as:", _
                        "More details goes here...", _
                        False, _
                        "Please e-mail the saved report to your service representative." & vbCrLf & _
                        "Please attach any useful screendumps or other relevant information to the e-mail as well." & vbCrLf & _
                        vbCrLf & "Thank You !", _
                        "MoreInfo.rtf", "Solrato Shared", False, False, True, _
                        "Solrato Problem Report Wizard", "ProblemReport")

                    ' The integer arguments count up from 0 in the listed order.
                    _configDs.Reproducability.AddReproducabilityRow("Happened once", 0, config)
                    _configDs.Reproducability.AddReproducabilityRow("Happens occasionally", 1, config)
                    _configDs.Reproducability.AddReproducabilityRow("Always happens", 2, config)

                    _configDs.ProblemRating.AddProblemRatingRow("Cosmetic", 0, config)
                    _configDs.ProblemRating.AddProblemRatingRow("Malfunction", 1, config)
                    _configDs.ProblemRating.AddProblemRatingRow("Fatal", 2, config)
                    _configDs.ProblemRating.AddProblemRatingRow("Missing functionality", 3, config)

                    ' Writing the defaults to disk means later runs read this file instead of
                    ' prompting again.
                    _configDs.WriteXml(configFile)
                Else
                    'Say goodbye
                    Throw New ProblemReportException("Problem Report Wizard terminated because Configuration file was not found and not recreated.", True, Nothing)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Registry subkey path relative to a hive; no hive is chosen here.
    ''' </summary>
    Public Const SOFTWARE_SOLRATO_REGISTRYPATH As String = "Software\Solrato"
End Class
