' Hosts the run-setup variables view as one wizard step and reports the user's choice back to the
' caller through DialogResult: OK after a successful run-mode verification, Retry for back, and
' Cancel for close. Sample import goes through a temp file: ImportSampleValues creates the file,
' and ImportDataFromLIMSSystem writes a stub into it, hands it to the base class import, validates
' it against its DTD and loads it into MethodManager. It then picks up an optional sidecar sample
' data file into the shared WizardService. After that the view is reinitialized to show the new
' values. GetNumberOfSamples reports 10 or 0, depending on whether the blocks' cycle data tables
' hold variable values.
Imports System.ComponentModel
Imports Solrato.ExceptionManagement
Imports Solrato.MessageManagement
Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.ControlSoftware
Imports Solrato.S200.WizardsUtil
Imports System.Text
Imports Solrato.MethodRun.Util


Public Class EnterRunVariablesForm

    Inherits AutoSampleImportHandler


#Region " Constants "

    ''' <summary>
    ''' Appended to the temp import path to find the optional sidecar file, so "tmpA.tmp" is paired
    ''' with "tmpA.tmp.sampledata".
    ''' </summary>
    Private Const _SAMPLE_DATA_FILE_EXTENSION As String = ".sampledata"

#End Region

#Region " Class Members "

    ''' <summary>
    ''' Created and docked in Initialize, then initialized for RunSetup in OnLoad and again after
    ''' every import.
    ''' </summary>
    Private _methodVariablesControl As MethodVariablesView    'The main control showing teh variables in the method

    ''' <summary>
    ''' Invoked only when the form closes with DialogResult Cancel, before the save prompt is shown.
    ''' </summary>
    Private _saveMethod As WizMain.SaveBagDelegate            'Delegate for the base form
    Private _wizardService As WizardService                   'Class taking care of the wizard related stuff
#End Region

#Region " Constructors "

    Friend Sub New(ByVal wizardService As WizardService, ByVal saveMethod As WizMain.SaveBagDelegate)
        ' InitializeComponent must run before Initialize, because Initialize adds the view to the
        ' designer-created Panel1.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        _wizardService = wizardService
        _saveMethod = saveMethod

        Initialize()
    End Sub

#End Region

#Region " Manual Data Handling Methods "

    ''' <summary>
    ''' Any failure is raised as a ModelException wrapping an ImportException, which says whether
    ''' DTD validation failed or the cause was unknown.
    ''' </summary>
    Private Sub ImportDataFromLIMSSystem(ByVal tempFileToBeCreatedWithPath As String)

        'Temp files are temporary files that represent the information passed from and to the LIMS system.
        'The is an optional sampledata file that represent information about each single run that may be passed.

        'Actually we use the stub file only to ensure that the user understand what the file represent.
        'In some test scenarios we also want to be able to call the LIMS system with an already existing importfile.
        'To make this easier we always try to save the stub file first.
        'Ideally we would probably do a check if such file exist, far better though to always update with the latest version of the stub entries...
        MethodManager.Instance.GenerateCycleDataTablesImportFileStub.Save(tempFileToBeCreatedWithPath)

        ' Whatever the file holds after this base class call is what gets validated and imported
        ' below.
        ImportSamleInformation(tempFileToBeCreatedWithPath, Me)

        Dim xmlReaderSettings As New System.Xml.XmlReaderSettings

        Dim xmlReader As System.Xml.XmlReader = Nothing

        Try
            ' The DTD is parsed and validated, but with no XmlResolver no external references are
            ' resolved.
            xmlReaderSettings.ValidationType = System.Xml.ValidationType.DTD
            xmlReaderSettings.DtdProcessing = System.Xml.DtdProcessing.Parse
            xmlReaderSettings.XmlResolver = Nothing

            Dim xmlTextReader As New System.Xml.XmlTextReader(tempFileToBeCreatedWithPath)
            xmlTextReader.DtdProcessing = System.Xml.DtdProcessing.Parse
            xmlTextReader.XmlResolver = Nothing

            ' No ValidationEventHandler is attached, so DTD validation errors are thrown as
            ' XmlSchemaException while reading.
            xmlReader = System.Xml.XmlReader.Create(xmlTextReader, xmlReaderSettings)

            'we do this just to trigger the dtd validation.
            Dim readSucessfully As Boolean = True
            ' Read returns False at end of input, so the loop walks the whole document and
            ' validates all of it before any data is imported.
            While readSucessfully
                readSucessfully = xmlReader.Read
            End While

            Dim xmlImportData As New System.Xml.XmlDocument
            xmlImportData.XmlResolver = Nothing
            ' The file is parsed a second time, without validation, into a DOM that MethodManager
            ' consumes.
            xmlImportData.Load(tempFileToBeCreatedWithPath)

            ' An ImportException thrown here is rewrapped by the second catch below, keeping its
            ' original type.
            MethodManager.Instance.ImportCycleDataTablesData(xmlImportData)

            Try

                'Try to read a sampledata file
                If System.IO.File.Exists(tempFileToBeCreatedWithPath & _SAMPLE_DATA_FILE_EXTENSION) Then
                    ' The sidecar file is read only after the cycle data import succeeded.
                    _wizardService.ImportedSampleData = New ImportedSampleData(tempFileToBeCreatedWithPath & _SAMPLE_DATA_FILE_EXTENSION)
                Else
                    _wizardService.ImportedSampleData = Nothing
                End If
            Catch ex As Exception
                'This is just an optional file, so we just log any exception
                ExceptionManager.Instance.LogException(ex)
                ' A broken sidecar file does not undo the cycle data import; the sample data is
                ' just cleared.
                _wizardService.ImportedSampleData = Nothing
            End Try

            ' Exit Sub inside Try still runs the Finally block, so the validating reader is closed
            ' on success as well.
            Exit Sub
        Catch xmlSchemaEx As System.Xml.Schema.XmlSchemaException
            Dim innerEx As New Solrato.MethodRun.Model.ImportException(ImportExceptionType.importFileValidationFailed, "Import file did not pass data type definition validation.", xmlSchemaEx)
            Throw New Solrato.MethodRun.Model.ModelException("Import failed.", innerEx)

        Catch importEx As Solrato.MethodRun.Model.ImportException
            Throw New Solrato.MethodRun.Model.ModelException("Import failed.", importEx)

        Catch ex As Exception
            Dim innerEx As New Solrato.MethodRun.Model.ImportException(ImportExceptionType.importFailedForUnknownReason, "Import failed.", ex)
            Throw New Solrato.MethodRun.Model.ModelException("Import failed.", innerEx)

        Finally

            If Not xmlReader Is Nothing Then
                xmlReader.Close()
                xmlReader = Nothing
            End If

        End Try

    End Sub

    Private Sub _nextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _nextButton.Click

        Try

            Dim message As New StringBuilder
            ' If verification fails, the collected message is shown and the form stays open with
            ' no DialogResult set.
            If Not MethodManager.Instance.VerifyMethod(message, VerificationMode.runMode) Then
                MessageManager.Instance.ShowDialog(Me, message.ToString, "Verification failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1, String.Empty)
            Else
                'Show the next step, the settings for the forms
                DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _backButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _backButton.Click
        Try
            ' Retry is the value the caller receives for a step back.
            DialogResult = System.Windows.Forms.DialogResult.Retry
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub


    Private Sub Initialize()

        Try

            'Add the control handling the variables
            _methodVariablesControl = New MethodVariablesView()
            ' Errors here are shown rather than thrown, so construction finishes even if the view
            ' could not be added.
            Panel1.Controls.Add(_methodVariablesControl)
            _methodVariablesControl.Dock = System.Windows.Forms.DockStyle.Fill

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub


    Private Sub _closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _closeButton.Click
        Try
            ' Setting Cancel closes the form, and OnClosing then saves the method and asks about
            ' template changes.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Protected Overloads Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            ' The window position is saved on every close, whatever the DialogResult.
            _wizardService.SaveWizardPosition(Me)

            If DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                _saveMethod.Invoke()

                ' If the prompt returns False, the close is cancelled and the form stays open,
                ' although the method was already saved through the delegate.
                If Not _wizardService.CloseAndSaveChangesInTemplatePrompt(Me) Then
                    e.Cancel = True
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try

    End Sub

    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        Try
            MyBase.OnLoad(e)

            Icon = ControlSoftware.MainForm.Icon

            ' The import button follows the base class flag SampleInformationImportEnabled.
            If SampleInformationImportEnabled Then
                _importButton.Enabled = True
            Else
                _importButton.Enabled = False
            End If

            _wizardService.SetWizardCaption(Me)

            ' The True argument is passed on every initialization of the view, both here and after
            ' an import.
            _methodVariablesControl.Initialize(EnterVariablesViewPurpose.RunSetup, True)

            WizardService.SetupWizardButtonPositions(_buttonsPanel)
            _wizardService.SetWizardPosition(Me)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

#End Region

    Private Sub _importButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _importButton.Click
        Try
            ImportSampleValues()
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    Private Sub _helpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _helpButton.Click
        Try
            Help.HelpManager.Instance.ShowHelp(Me, System.Windows.Forms.HelpNavigator.Topic, "MethodRun_Sample_and_Assay_Setup")
        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False at the first block that has no cycle data table, or whose field tree counts
    ''' zero non-empty variable values. Blocks whose tree or root node is Nothing are skipped, and
    ''' an empty block list yields True.
    ''' </summary>
    Private Function AllBlocksHasVariableValues() As Boolean

        Dim returnValue As Boolean = True

        With MethodManager.Instance

            For Each blockKey As DictionaryEntry In .FetchAllBlocks
                Dim cycleDataTable As CycleDataTableAdapter = .FetchBlockAdapter(CStr(blockKey.Key)).GetCycleDataTableAdapter
                If Not cycleDataTable Is Nothing Then
                    Dim tree As BTree = cycleDataTable.GetFieldsAsTree(CycleDataTableAdapter.FieldDataOrder.Group)
                    If Not tree Is Nothing AndAlso Not tree.RootNode Is Nothing Then
                        If GetFieldsData(tree.RootNode, cycleDataTable) = 0 Then
                            returnValue = False
                            Exit For
                        End If
                    End If
                Else
                    returnValue = False
                    Exit For
                End If
            Next

        End With

        Return returnValue

    End Function


    ''' <summary>
    ''' Counts the non-empty variable value strings in a node, all its descendants and all its
    ''' following siblings with their descendants. Depth is handled by recursing into Child and
    ''' breadth by the loop over NextSibling. For example, a variable field with values "5", "" and
    ''' Nothing, plus a child field with "a", gives 1 + 1 = 2.
    ''' </summary>
    Private Shared Function GetFieldsData(ByVal node As IBTreeNode, ByVal cycleDataTable As CycleDataTableAdapter) As Integer

        Dim fields As FieldData = TryCast(node.Value, FieldData)
        Dim fieldId As Integer
        Dim variables As ArrayList
        Dim fieldDataHits As Integer

        'Everthing is the same for generic fields
        If Not (fields Is Nothing) Then
            ' Non-variable fields add nothing themselves, but their children are still visited.
            If fields.IsVariable Then
                fieldId = fields.Id

                variables = cycleDataTable.GetVariableValues(fieldId)

                For Cnt As Integer = 0 To variables.Count - 1
                    ' Empty strings and Nothing are not counted as values.
                    If Not String.IsNullOrEmpty(CType(variables.Item(Cnt), String)) Then
                        fieldDataHits = fieldDataHits + 1
                    End If
                Next
            End If
        End If

        'Iterate through the child nodes and subsequent siblings of this node
        If Not node.Child Is Nothing Then
            fieldDataHits = fieldDataHits + GetFieldsData(node.Child, cycleDataTable)
        End If

        ' Each sibling gets the same counting as the first node, and its children are recursed
        ' into.
        While Not node.NextSibling Is Nothing
            node = node.NextSibling

            fields = TryCast(node.Value, FieldData)

            'Everthing is the same for generic fields
            If Not (fields Is Nothing) Then
                If fields.IsVariable Then
                    fieldId = fields.Id
                    variables = cycleDataTable.GetVariableValues(fieldId)
                    For Cnt As Integer = 0 To variables.Count - 1
                        If Not String.IsNullOrEmpty(CType(variables.Item(Cnt), String)) Then
                            fieldDataHits = fieldDataHits + 1
                        End If
                    Next
                End If
            End If

            If Not node.Child Is Nothing Then
                fieldDataHits = fieldDataHits + GetFieldsData(node.Child, cycleDataTable)
            End If

        End While

        Return fieldDataHits

    End Function

    Protected Overrides Function GetNumberOfSamples() As Integer

        Dim fieldDataHits As Integer = 0

        If AllBlocksHasVariableValues() Then
            ' The count is a fixed 10 rather than a real sample count; only whether every block
            ' passed the check matters here.
            fieldDataHits = 10
        End If

        Return fieldDataHits

    End Function


    Protected Overrides Sub ImportSampleValues()
        ' GetTempFileName creates an empty file and returns its path, and the stub save then
        ' overwrites that file.
        Dim tempfileName As String = System.IO.Path.GetTempFileName
        ImportDataFromLIMSSystem(tempfileName)
        ' Reinitializing the view makes it show the values that were just imported into
        ' MethodManager.
        _methodVariablesControl.Initialize(EnterVariablesViewPurpose.RunSetup, True)
        System.IO.File.Delete(tempfileName)
    End Sub
End Class
