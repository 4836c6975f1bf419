' Builds an ordered list of labelled lines describing a result file and the software around it,
' and renders that list three ways: as RTF shown read-only in a modal dialog, as an XML section,
' and as rows in an Excel worksheet. GetRichTextLines is the single source for all three. Its
' flags decide whether service-level details appear, whether repeated labels are blanked, and
' whether export-friendly formatting is used. Header lines open a section, and every following
' non-header line belongs to the most recent header; each renderer relies on that ordering.
Imports System.Globalization
Imports System.Text
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports Solrato.S200.SharedModules.ExportToExcel
Imports Solrato.S200.SharedModules
Imports Solrato.Windows.Forms
Imports Solrato.XmlManagement
Imports System.IO

Friend Class FilePropertiesDialogBox

    ''' <summary>
    ''' Private, so instances come only from DoModal.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend Shared Sub DoModal( _
            ByVal parent As System.Windows.Forms.Form, _
            ByVal data As DataManager)
        ' The RTF is filled in and locked before ShowDialog, and Using disposes the form once the
        ' modal loop returns.
        Using dialog As New FilePropertiesDialogBox
        With dialog
            ._richTextBox.Rtf = GetPropertiesAsRTF(data)
            ._richTextBox.ReadOnly = True
            .StartPosition = FormStartPosition.CenterParent
            ' parent must not be Nothing, because its Icon is read here and it also serves as the
            ' owner for centring.
            .Icon = parent.Icon
            .ShowDialog(parent)
        End With
        End Using
    End Sub

    ''' <summary>
    ''' Renders the lines into an off-screen RichTextBox and returns its Rtf. It passes True for
    ''' both flags, so the dialog shows service details when the internal level is active and blanks
    ''' repeated labels under one heading.
    ''' </summary>
    Friend Shared Function GetPropertiesAsRTF( _
            ByVal data As DataManager) As String

        Dim propertiesText As RichTextBox = New RichTextBox
        Dim standardFont As Font = New Font("Arial", 10, FontStyle.Regular)
        Dim boldFont As Font = New Font("Arial", 10, FontStyle.Bold)
        Dim lines As ArrayList

        ' Determine the optimum tabs 
        ' index 0 for spacer 
        ' index 1 for 1st column (bold header key) 
        ' index 2 for 2nd column (normal text value)
        Dim tabs(2) As Integer

        lines = GetRichTextLines(data, True, True)
        With propertiesText
            .Clear()

            ' find the spacer between columns
            Dim maxWidth As Single = 0
            ' Graphics from the hidden box is used only for measuring and is disposed before any
            ' text is inserted.
            Dim graphics As Graphics = .CreateGraphics()
            ' Each data line starts with a tab, so keys begin at this first stop, which is the
            ' width of two spaces.
            tabs(0) = CInt(graphics.MeasureString("  ", standardFont).Width)

            ' Only non-header keys are measured, and Key appends the colon, so the width includes
            ' it. Headers are skipped because they sit bold on their own line.
            For Each line As RichTextLine In lines
                If Not (line.IsHeader) Then
                    With graphics.MeasureString(line.Key, standardFont)
                        maxWidth = CInt(System.Math.Max(.Width, maxWidth))
                    End With
                End If
            Next

            ' set position for first column tabstop     
            tabs(1) = CInt(maxWidth + graphics.MeasureString("  ", standardFont).Width)

            graphics.Dispose()
            graphics = Nothing


            ' The box starts empty and SelectedText inserts at the caret, so lines are appended in
            ' list order. Formatting set just before each insert applies only to that inserted
            ' text.
            For Each line As RichTextLine In lines

                Dim _formattedLine As StringBuilder = New StringBuilder
                If (line.IsHeader) Then
                    ' The text is still empty before the first header, so that header gets no
                    ' blank line. Every later header is preceded by one blank line.
                    If (.Text.Length > 0) Then
                        _formattedLine.Append(vbCrLf)
                    End If

                    _formattedLine.Append(line.Key)
                    _formattedLine.Append(vbCrLf)
                    .SelectionFont = boldFont
                    .SelectedText = _formattedLine.ToString
                Else
                    _formattedLine.Append(Chr(9))
                    _formattedLine.Append(line.Key)
                    _formattedLine.Append(Chr(9))
                    _formattedLine.Append(line.Value)
                    _formattedLine.Append(vbCrLf)
                    ' Selection formatting affects only text inserted afterwards, so the tabs,
                    ' font and indent are reapplied for every data line.
                    .SelectionTabs = tabs   ' set tabstops to retain columns
                    .SelectionFont = standardFont
                    ' Wrapped continuation lines of a long value start at the value column instead
                    ' of the left margin.
                    .SelectionHangingIndent = tabs(1)           ' align all lines after the first
                    .SelectedText = _formattedLine.ToString
                End If
            Next
        End With

        ' Rtf is read before the box is disposed. The fonts are released after the box, since it
        ' used them.
        Dim rtf As String = propertiesText.Rtf
        propertiesText.Dispose()
        standardFont.Dispose()
        boldFont.Dispose()
        Return rtf

    End Function

    ' Get all information about current file
    ' Include service level information
    ' Include all information keys with blank value
    Private Shared Function GetRichTextLines( _
            ByVal data As DataManager, _
            ByVal allowServiceLevelInformation As Boolean, _
            ByVal allowBlankKeys As Boolean, _
            Optional ByVal listWillBeExported As Boolean = False) As ArrayList

        ' Sections are added in a fixed order: file, run, instrument, user, created-with software,
        ' current software, then chip. Most items are skipped when their key is absent from
        ' EnvironmentVariables, but each section header is always added, except the chip header.
        Dim lines As New ArrayList
        Dim _moduleCount As Integer
        Dim i As Integer
        Dim formatProvider As IFormatProvider

        ' Export uses invariant number and date formatting, so output matches on every machine.
        ' The dialog uses the current culture.
        If listWillBeExported Then
            formatProvider = NumberFormatInfo.InvariantInfo
        Else
            formatProvider = NumberFormatInfo.CurrentInfo
        End If

        ' file info
        lines.Add(RichTextLine.NewLine("Result File", "", True))
        lines.Add(RichTextLine.NewLine("Name", Path.GetFileName(data.FileName)))
        lines.Add(RichTextLine.NewLine("Path", Path.GetDirectoryName(data.FileName)))
        ' The spaces in the format are literal group separators, and Trim drops the ones left
        ' before unused high groups. So 1234567 becomes "1 234 567 bytes", and a zero-length file
        ' gives " bytes". FileInfo.Length throws if the file no longer exists.
        lines.Add(RichTextLine.NewLine("Size", String.Concat(New FileInfo(data.FileName).Length.ToString("### ### ### ###").Trim(), " bytes")))

        ' run information
        lines.Add(RichTextLine.NewLine("Run Information", "", True))
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.RunType) Then
            lines.Add(RichTextLine.NewLine("Type", data.EnvironmentVariables.Value(EnvironmentVariableKeys.RunType)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.MethodName) Then
            lines.Add(RichTextLine.NewLine("Method", data.EnvironmentVariables.Value(EnvironmentVariableKeys.MethodName)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.Template) Then
            lines.Add(RichTextLine.NewLine("Template", data.EnvironmentVariables.Value(EnvironmentVariableKeys.Template)))
        End If
        ' These three lines are added whenever IsPublishedRun is True, with no ContainsKey check
        ' on their keys.
        If data.IsPublishedRun = True Then
            lines.Add(RichTextLine.NewLine("Published Procedure", data.EnvironmentVariables.Value(EnvironmentVariableKeys.PublishedProcedureName)))
            lines.Add(RichTextLine.NewLine("Published Procedure Version", data.EnvironmentVariables.Value(EnvironmentVariableKeys.PublishedProcedureVersion)))
            lines.Add(RichTextLine.NewLine("Published Procedure File", data.EnvironmentVariables.Value(EnvironmentVariableKeys.PublishedProcedureFile)))
        End If

        lines.Add(RichTextLine.NewLine("Cycles", data.Cycles.Count.ToString))
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.StartTime) Then
            ' The stored value is an OLE Automation date: days as a double, parsed invariantly,
            ' where the fractional part is the time of day (.5 means noon). It is then formatted
            ' with the chosen provider.
            lines.Add(RichTextLine.NewLine("Start", DateTime.FromOADate(Double.Parse(data.EnvironmentVariables.Value(EnvironmentVariableKeys.StartTime), NumberFormatInfo.InvariantInfo)).ToString(formatProvider)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.StopTime) Then
            lines.Add(RichTextLine.NewLine("End", DateTime.FromOADate(Double.Parse(data.EnvironmentVariables.Value(EnvironmentVariableKeys.StopTime), NumberFormatInfo.InvariantInfo)).ToString(formatProvider)))
        Else
            ' Unlike Start, an End line is always present, showing the NA resource string when no
            ' stop time was recorded.
            lines.Add(RichTextLine.NewLine("End", StringTable.GetString(StringTable.StringResourceId.NA)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.UnexpectedEndMessage) Then
            lines.Add(RichTextLine.NewLine( _
                "Reason for unexpected end of run", _
                data.EnvironmentVariables.Value(EnvironmentVariableKeys.UnexpectedEndMessage)))

        End If
        ' These lines need both the internal service level and the caller's flag. The dialog
        ' passes True, while the XML and Excel paths pass False, so they never include these
        ' lines.
        If StateManager.Instance.ServiceModeLevel = ServiceModeLevels.Internal AndAlso allowServiceLevelInformation = True Then
            lines.Add(RichTextLine.NewLine("Service Mode Level", data.EnvironmentVariables.Value(EnvironmentVariableKeys.ServiceModeLevel)))
            lines.Add(RichTextLine.NewLine("OS", data.EnvironmentVariables.Value(EnvironmentVariableKeys.OSPlatform)))
            lines.Add(RichTextLine.NewLine("OS Version", data.EnvironmentVariables.Value(EnvironmentVariableKeys.OSVersion)))
        End If

        ' instrument information
        lines.Add(RichTextLine.NewLine("Instrument", "", True))
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.InstrumentType) Then
            lines.Add(RichTextLine.NewLine("Instrument Type", data.EnvironmentVariables.Value(EnvironmentVariableKeys.InstrumentType)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.InstrumentId) Then
            lines.Add(RichTextLine.NewLine("Instrument Id", data.EnvironmentVariables.Value(EnvironmentVariableKeys.InstrumentId)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.InstrumentIFCType) Then
            lines.Add(RichTextLine.NewLine("IFC", data.EnvironmentVariables.Value(EnvironmentVariableKeys.InstrumentIFCType)))
        End If

        ' user information
        lines.Add(RichTextLine.NewLine("User Information", "", True))
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.OWNER) Then
            lines.Add(RichTextLine.NewLine("Run Performed By", data.EnvironmentVariables.Value(EnvironmentVariableKeys.OWNER)))
        End If
        lines.Add(RichTextLine.NewLine("Current User", Environment.UserName))

        ' software name and version
        lines.Add(RichTextLine.NewLine("Created With Software", "", True))
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.SystemComponentName) Then
            lines.Add(RichTextLine.NewLine("Name", data.EnvironmentVariables.Value(EnvironmentVariableKeys.SystemComponentName)))
        End If
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.SystemComponentVersion) Then
            lines.Add(RichTextLine.NewLine("Version", data.EnvironmentVariables.Value(EnvironmentVariableKeys.SystemComponentVersion)))
        End If

        ' additional modules
        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.ModulesCount) Then
            ' Modules are numbered from 1. Each value is read under the key formed by
            ' ModuleOwner's string form followed by the index, and a count of 0 adds nothing.
            _moduleCount = CInt(data.EnvironmentVariables.Value(EnvironmentVariableKeys.ModulesCount))
            For i = 1 To _moduleCount
                ' Every module line uses the same label: the blank-key resource for the dialog, or
                ' the module label resource otherwise.
                If allowBlankKeys Then
                    lines.Add(RichTextLine.NewLine(StringTable.GetString(StringTable.StringResourceId.FilePropertiesBlank), data.EnvironmentVariables.Value(String.Concat(EnvironmentVariableKeys.ModuleOwner.ToString, i.ToString))))
                Else
                    lines.Add(RichTextLine.NewLine(StringTable.GetString(StringTable.StringResourceId.ModuleLbl), data.EnvironmentVariables.Value(String.Concat(EnvironmentVariableKeys.ModuleOwner.ToString, i.ToString))))
                End If
            Next
        End If

        If data.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.UpdatesCount) Then
            Dim updatesCount As Integer
            updatesCount = CInt(data.EnvironmentVariables.Value(EnvironmentVariableKeys.UpdatesCount))
            If updatesCount >= 1 Then
                Dim label As String = "Updates"
                ' Missing indexes are skipped. Only the first entry found gets "Updates"; with
                ' allowBlankKeys the rest get " ". For example, a count of 3 with only entries 1
                ' and 3 present shows "Updates" and then " ".
                For i = 1 To updatesCount
                    If data.EnvironmentVariables.ContainsKey(String.Concat(EnvironmentVariableKeys.Update.ToString, i.ToString)) Then
                        lines.Add(RichTextLine.NewLine(label, data.EnvironmentVariables.Value(String.Concat(EnvironmentVariableKeys.Update.ToString, i.ToString))))
                        If allowBlankKeys Then
                            label = " "
                        End If
                    End If
                Next
            End If
        End If

        ' current software
        lines.Add(RichTextLine.NewLine("Current Software", "", True))
        lines.Add(RichTextLine.NewLine("Name", "Solrato S200 Control Software"))
        ' These values describe the running application, not the software that wrote the file.
        lines.Add(RichTextLine.NewLine("Version", Product.applicationVersion_gb))

        If InstalledAddonPackages.GxpPackagedInstalled Then
            If allowBlankKeys Then
                ' A single space as the key keeps the line as a data row with no visible label,
                ' since Key leaves a blank key without a colon.
                lines.Add(RichTextLine.NewLine(" ", "GxP Package"))
            Else
                lines.Add(RichTextLine.NewLine("Module", "GxP Package"))
            End If
        End If

        ' Uses the same first-label-then-blank pattern as the file's recorded updates, but lists
        ' updates installed in the current software.
        If SoftwareUpdates.IsAvailable Then
            Dim label As String = "Updates"
            For Each item As SoftwareUpdates.UpdateItem In SoftwareUpdates.Updates
                lines.Add(RichTextLine.NewLine(label, item.Description))
                If allowBlankKeys Then
                    label = " "
                End If
            Next
        End If

        ' chip information
        With data.ResultFileInformation.ChipInformation
            ' The whole chip section, header included, appears only when a non-empty ChipId is
            ' present.
            If Not (.ChipId Is Nothing) AndAlso .ChipId.Length > 0 Then
                lines.Add(RichTextLine.NewLine("Chip Information", "", True))
                lines.Add(RichTextLine.NewLine("Chip Id", .ChipId))
                lines.Add(RichTextLine.NewLine("Chip Lot No", .ChipLotNumber))
                lines.Add(RichTextLine.NewLine("Chip Name", .ChipName))
                lines.Add(RichTextLine.NewLine("First Dock Date", .FirstDockDate.ToString("d", formatProvider)))
                lines.Add(RichTextLine.NewLine("Last Modification Date", .LastModificationDate.ToString("d", formatProvider)))

                For Each spot As SpotInformationItem In .SpotInformations

                    ' For export, the header stays the fixed "Immobilization" and the flow cell
                    ' name becomes its own value, so XML section names do not vary per spot. The
                    ' dialog puts the name into the header instead.
                    If listWillBeExported Then
                        lines.Add(RichTextLine.NewLine("Immobilization", "", True))
                        lines.Add(RichTextLine.NewLine("Flow cell", spot.Name))
                    Else
                        lines.Add(RichTextLine.NewLine(String.Concat("Immobilization in ", spot.Name), "", True))
                    End If

                    If spot.ImmobilizationComment.Length > 0 Then
                        lines.Add(RichTextLine.NewLine("Comment", spot.ImmobilizationComment))
                    End If

                    lines.Add(RichTextLine.NewLine("Immobilization Date", spot.ImmobilizationDate.ToString(formatProvider)))
                    lines.Add(RichTextLine.NewLine("Immobilization Result File", spot.ImmobilizationResultFile))
                    lines.Add(RichTextLine.NewLine("Ligand", spot.LigandName))

                    If spot.LigandMolecularWeightIsDefined Then
                        ' Export labels drop the unit brackets, which would otherwise end up in
                        ' XML node names.
                        lines.Add(RichTextLine.NewLine(If(listWillBeExported, "Ligand MW", "Ligand MW [Da]"), spot.LigandMolecularWeight.ToString(formatProvider)))
                    End If

                    If listWillBeExported Then
                        lines.Add(RichTextLine.NewLine("Final Response", spot.LigandLevel.ToString(formatProvider)))
                    Else
                        lines.Add(RichTextLine.NewLine("Final Response [RU]", spot.LigandLevel.ToString(formatProvider)))
                    End If

                Next spot
            End If
        End With


        Return lines

    End Function

    ''' <summary>
    ''' Immutable key/value record, optionally flagged as a section header, created only through
    ''' NewLine.
    ''' </summary>
    Private Class RichTextLine
        Private _isHeader As Boolean
        Private _key As String = ""
        Private _value As String = ""

        Private Sub New()
            ' make New Line private - adds flexibility
        End Sub

        ''' <summary>
        ''' Headers are created with an empty value and isHeader True; callers pass only key and
        ''' value for data lines.
        ''' </summary>
        Public Shared Function NewLine(ByVal key As String, ByVal value As String, Optional ByVal isHeader As Boolean = False) As RichTextLine
            Dim newLineItem As RichTextLine = New RichTextLine()
            With newLineItem
                ._isHeader = isHeader
                ._value = value
                ._key = key
            End With
            Return newLineItem
        End Function

        Public ReadOnly Property IsHeader() As Boolean
            Get
                Return _isHeader
            End Get
        End Property

        ' add the colon if not already there - except for headers
        Public ReadOnly Property Key(Optional ByVal includeColon As Boolean = True) As String
            Get
                ' The colon is added only to non-header keys that have visible text and do not
                ' already end with ":". The trimmed key is used, so "Name" gives "Name:", while "
                ' " and headers come back unchanged.
                If includeColon AndAlso Not (IsHeader) AndAlso _key.Trim.Length > 0 AndAlso Not _
                    (_key.EndsWith(":")) Then
                    Return String.Concat(_key.Trim, ":")
                Else
                    Return _key
                End If
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Root FileInformation gets one child section per header, named from the header with spaces
    ''' and "=" removed, e.g. "Run Information" gives RunInformation. Each data line becomes a
    ''' string node in the latest section, named from its key without the colon and spaces. Repeated
    ''' headers such as "Immobilization" per spot give sibling sections with the same name, and
    ''' repeated labels such as Updates can give same-named nodes.
    ''' </summary>
    Public Shared Function GetPropertiesAsXML(ByVal data As DataManager) As XmlSection
        Dim propertiesXmlSection As XmlSection
        propertiesXmlSection = New XmlSection("<FileInformation></FileInformation>")
        Dim sectionToAddLinesTo As XmlSection
        sectionToAddLinesTo = propertiesXmlSection
        ' Service details are off and blank keys are off, so every data line keeps a real label
        ' for its node name. Export formatting is on.
        For Each line As RichTextLine In GetRichTextLines(data, False, False, listWillBeExported:=True)
            If line.IsHeader Then
                'parent is propertiesXmlSection
                sectionToAddLinesTo = propertiesXmlSection.AddChildSection( _
                           propertiesXmlSection.CreateChildSection(line.Key.Replace(" ", "").Replace("=", "")))
            Else
                'parent is one of the secondary nodes of propertiesXmlSection
                sectionToAddLinesTo.AddChildNode( _
                  line.Key(False).Replace(" ", ""), line.Value, XmlSectionValueNodeType.String)
            End If
        Next
        Return propertiesXmlSection
    End Function

    Public Shared Sub ExportToExcel(ByVal data As DataManager, ByVal worksheet As ExcelWorkSheet)
        ' do not modify info for user shown in dialog box
        GetRichTextLines(data, StateManager.Instance.ServiceModeLevel <> ServiceModeLevels.None, True)
        Dim isFirstLine As Boolean = True
        ' The lines are built with both flags False and the default export setting, so values use
        ' current-culture formatting and labels keep their units and colons.
        For Each line As RichTextLine In GetRichTextLines(data, False, False)
            If line.IsHeader Then
                ' A blank row separates sections, but not before the first header at the top of
                ' the sheet.
                If Not (isFirstLine) Then
                    worksheet.GotoNextRow()
                End If
                worksheet.InsertTextRow(line.Key)
            Else
                worksheet.InsertTextRow(line.Key, line.Value)
            End If
            isFirstLine = False
        Next
    End Sub

    Private Sub _helpButton_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles _helpButton.Click

        Try
            ' Exceptions from opening help are shown in a dialog owned by this form instead of
            ' escaping the click handler.
            [Global].MyShowHelpTopic(Me, HelpTopics.FileProperties)
        Catch ex As Exception
            ExceptionDialogBox.ShowDialog(Me, ex)
        End Try

    End Sub

End Class
