Option Explicit On

Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.Threading
Imports System.Windows.Forms

Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.Data.DataManagementBase
Imports Solrato.ExceptionManagement
Imports Solrato.Windows.Forms
Imports Solrato.Windows.Forms.ReportControl
Imports Solrato.S200.SharedModules
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.InstrumentManagement.MethodParsing
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.PublishedProceduresManagement

Public Class WizardService

#Region "Unchanged in template version 1"

    Public Const DEFAULTREPORTSECTION_WIZARDTEMPLATE As String = "Template-MethodOrTemplate"

#End Region

#Region "New in template version 1"

    Friend Const PREPARERUNPROTOCOL_REPORTSECTION As String = "Template-PrepareRunProtocol"

#End Region

#Region " The template version number is stored with the Chip bag (template version 0) "

    Private Const CHIP_BAG As String = "Chip"
    Private Const CHIP_KEY As String = "Chip"

#End Region

#Region " The template version number is stored with the Template Version bag (template version 1) "

    Private Const VERSION_BAG As String = "WizardTemplateVersion"
    Private Const VERSION_KEY As String = "WizardTemplateVersion"

#End Region

#Region " NameSpace Constants "

    Protected Const PROPERTIESNODE As String = "Properties"
    Protected Const TEMPLATEPREVIEWNODE As String = "HtmlPreview"

#End Region

#Region " Private Members "

    Private _ownedByWizard As IWizard
    Private _wizardDefinition As WizardDefinition
    ''' <summary>
    ''' Declared WithEvents so that saves are handled by _propertyBags_Saving. The handler follows
    ''' the collection whenever this field is reassigned.
    ''' </summary>
    Private WithEvents _propertyBags As XmlBagCollection
    ' Prefer to drop property bags when creating a result by publishing
    Private _resultPropertyBags As XmlBagCollection
    ''' <summary>
    ''' True until the first dialog is placed; SetupInitialWizardPosition sets it again.
    ''' </summary>
    Private _firstWizardDialog As Boolean = True
    Private _maxFormSize As Size
    ''' <summary>
    ''' Bottom-right corner shared by all wizard steps.
    ''' </summary>
    Private _formBottomRightLocation As Point
    Private _lastWizardDialogHandle As IntPtr
    Private _runSettings As RunSettings
    Private _wizardMode As WizardMode = WizardMode.Run
    Private _wizardState As WizardStates = WizardStates.Unknown
    Private _wizardCloseReason As WizardCloseReason = WizardCloseReason.StillRunning
    Private _errorsDuringMDLMethodRun As Boolean
    Private _allowEditResultsDuringRun As Boolean = False
    Private _aborted As Boolean = False

#Region "RackPositionsWizardStepSize"

    Private _rackPositionsWizardStepSize As Size = Size.Empty

#End Region

    Private _rackPositionsWizardStepGridColumnWidths As List(Of Integer)

    Private _rackPositionsWizardStepGridContentColumnMinWidth As Integer = 0

    Private _publishedProcedure As RunProcedureItem = Nothing

    Private _timeandBufferParser As MethodParser

#End Region

#Region " Public Events "

    Public Delegate Sub WizardClosedEventHandler(ByVal sender As Object, ByVal e As WizardClosedEventArgs)

    Public Event WizardClosed As WizardClosedEventHandler

#End Region

#Region "Imported Sample Data"
    Private _importedSampleData As ImportedSampleData
    Public Property ImportedSampleData() As ImportedSampleData
        Get
            Return Me._importedSampleData
        End Get
        Set(ByVal value As ImportedSampleData)
            Me._importedSampleData = value
        End Set
    End Property

#End Region

#Region "TimeandBufferConsumption"
    Public ReadOnly Property TimeandBufferParser() As MethodParser
        Get
            Return Me._timeandBufferParser
        End Get
    End Property
#End Region

#Region " Public Properties "

    Public ReadOnly Property Wizard() As IWizard
        Get
            Return Me._ownedByWizard
        End Get
    End Property

    Public ReadOnly Property PropertyBags() As XmlBagCollection
        Get
            Return Me._propertyBags
        End Get
    End Property

    Public ReadOnly Property ResultsPropertyBags() As XmlBagCollection
        Get
            Return Me._resultPropertyBags
        End Get
    End Property

    Public ReadOnly Property RunSettings() As RunSettings
        Get
            Return Me._runSettings
        End Get
    End Property

    Public ReadOnly Property PublishedProcedure() As RunProcedureItem
        Get
            PublishedProcedure = _publishedProcedure
        End Get
    End Property

#Region " Aborted "

    ''' <summary>
    ''' When the local flag is False, the value comes from ControlSoftware.IsAborting, so an abort
    ''' raised elsewhere still shows here after Aborted = False was set. Once set True, the local
    ''' flag decides.
    ''' </summary>
    Public Property Aborted() As Boolean
        Get
            If Not Me._aborted Then
                Aborted = ControlSoftware.IsAborting
            Else
                Aborted = Me._aborted
            End If
        End Get
        Set(ByVal value As Boolean)
            Me._aborted = value
        End Set
    End Property

#End Region

    Public ReadOnly Property WizardDefinition() As WizardDefinition
        Get
            Return Me._wizardDefinition
        End Get
    End Property

    Public Property WizardMode() As WizardMode
        Get
            Return Me._wizardMode
        End Get
        Set(ByVal Value As WizardMode)
            Me._wizardMode = Value
        End Set
    End Property

    Public Property WizardState() As WizardStates
        Get
            Return Me._wizardState
        End Get
        Set(ByVal Value As WizardStates)
            Me._wizardState = Value
        End Set
    End Property

    Public Property WizardCloseReason() As WizardCloseReason
        Get
            Return Me._wizardCloseReason
        End Get
        Set(ByVal Value As WizardCloseReason)
            ' Only the first change away from StillRunning counts. The state becomes Closed and
            ' WizardClosed is raised once. Later sets are ignored, including a different reason,
            ' and setting StillRunning never reopens the wizard. The state is set before the
            ' event, so handlers already see Closed.
            If Me._wizardCloseReason = WizardCloseReason.StillRunning AndAlso _
                    Value <> WizardCloseReason.StillRunning Then
                Me._wizardState = WizardStates.Closed
                Me._wizardCloseReason = Value
                RaiseEvent WizardClosed(Me, New WizardClosedEventArgs(Value))
            End If
        End Set
    End Property

    Public Property ErrorsDuringMDLMethodRun() As Boolean
        Get
            Return Me._errorsDuringMDLMethodRun
        End Get
        Set(ByVal Value As Boolean)
            Me._errorsDuringMDLMethodRun = Value
        End Set
    End Property

#Region " TemplateFileType "

    Public Enum TemplateFileTypes
        None = 0
        WizardTemplate = 1
        Method = 2
    End Enum

    Public Enum TemplateOrResults
        Template = 0
        Results = 1
    End Enum

    Public Property TemplateFileType() As TemplateFileTypes
        Get
            ' Maps the namespace-level TemplateFileTypes onto this nested enum of the same name.
            ' An unmapped value beeps and falls off the end of the getter, which then returns 0,
            ' that is None.
            Select Case Me._wizardDefinition.TemplateFileType
                Case ApplicationManagement.TemplateFileTypes.Method
                    Return TemplateFileTypes.Method
                Case ApplicationManagement.TemplateFileTypes.WizardTemplate
                    Return TemplateFileTypes.WizardTemplate
                Case ApplicationManagement.TemplateFileTypes.None
                    Return TemplateFileTypes.None
                Case Else
                    Beep()
            End Select
        End Get
        Set(ByVal Value As TemplateFileTypes)
            'This functionality to temporary override the template stuff, after loading of the wizard template has been used
            'in the pasttemplate files were wizardtemplate not "mehtoso" define this has benn move to the definitions file
            'It is still not allowed to override the code, do not erase this!!!
            MsgBox("The WizardService.TemplateFileType Property should no longer be used!!! This setting are defined in the *.wizard file with the TemplateFileType property")


            ' Each set shows the message box first and then still applies the override to the
            ' wizard definition.
            Me._wizardDefinition.TemporarySetWizardFileType(Value)
        End Set
    End Property

#End Region

#Region " AllowEditResultsDuringRun "

    Public Property AllowEditResultsDuringRun() As Boolean
        Get
            Return Me._allowEditResultsDuringRun
        End Get
        Set(ByVal Value As Boolean)
            Me._allowEditResultsDuringRun = Value
        End Set
    End Property

#End Region

#Region " RackPositionsWizardStepSize "

    Friend Property RackPositionsWizardStepSize() As Size
        Get
            Return Me._rackPositionsWizardStepSize
        End Get
        Set(ByVal Value As Size)
            Me._rackPositionsWizardStepSize = Value
        End Set
    End Property

#End Region

    Friend Property RackPositionsWizardStepGridColumnWidths() As List(Of Integer)
        Get
            Return _rackPositionsWizardStepGridColumnWidths
        End Get
        Set(ByVal value As List(Of Integer))
            _rackPositionsWizardStepGridColumnWidths = value
        End Set
    End Property
    'This value is taken from the mapping of the current chip types. If the chipmapping changes, 
    'this value must change accordingly.
    Friend Property RackPositionsWizardStepGridcontentColumnMinwidth() As Integer
        Get
            Return _rackPositionsWizardStepGridContentColumnMinWidth

        End Get
        Set(ByVal value As Integer)
            _rackPositionsWizardStepGridContentColumnMinWidth = value
        End Set
    End Property

#End Region

#Region " Constructors "

#Region " Protected Constructor "

    ''' <summary>
    ''' Returns "N/A" when no chip is available or when the spot has no information.
    ''' </summary>
    Public Function GetLigandName(ByVal flowCell As Integer, ByVal spot As Integer) As String
        Dim instrumentChip As ChipInformation = ControlSoftware.GetInstrumentChip()

        If instrumentChip IsNot Nothing Then
            Dim spotinformation As SpotInformationItem = instrumentChip.SpotInformations.Item(flowCell, spot)

            If spotinformation IsNot Nothing Then
                Return spotinformation.LigandName
            Else
                Return "N/A"
            End If

        Else
            Return "N/A"
        End If
    End Function


#Region "Best practice alarm limits"
    Public Function ServiceModeLevel() As Integer
        Return ControlSoftware.ServiceModeLevel
    End Function
#End Region


    ''' <summary>
    ''' Builds a fresh service for a definition with empty template and results collections.
    ''' CreateWizardInstance must run before RunSettings, which is built from that instance. Both
    ''' collections carry the definition Id as SubType, which the loading constructors check
    ''' against.
    ''' </summary>
    Public Sub New(ByVal wizardDefinitionData As WizardDefinition)
        Me._wizardDefinition = wizardDefinitionData
        Me._ownedByWizard = wizardDefinitionData.CreateWizardInstance
        Me._runSettings = New RunSettings(Me._ownedByWizard)
        'Recreate a new empty properties container object for existing logic
        ' Use the name of the wizard as name for the sourceobject
        Me._propertyBags = New XmlBagCollection("WizardTemplate", wizardDefinitionData.Id)
        _propertyBags.CopyPropertiesInheritedFromWizardDefinitionToThisTemplate(wizardDefinitionData)
        _propertyBags.SetTemplatePropertyTypeName(wizardDefinitionData.Name)
        Me._resultPropertyBags = New XmlBagCollection("WizardResults", wizardDefinitionData.Id)

    End Sub

#End Region

#Region " Public Constructors "

    Public Sub New(ByVal wizardDefinition As WizardDefinition, ByVal templateFileName As String)
        ' The base constructor runs first. The wizard instance, RunSettings and an empty results
        ' collection therefore exist before the template collection is replaced below.
        Me.New(wizardDefinition)
        'Create new template file and load the properties bags from the XML template
        Me._propertyBags = New XmlBagCollection(templateFileName)
        ' A file that is not a wizard template fails with InvalidWizardTemplate. A template made
        ' for another wizard fails with InvalidWizardTemplateType; its SubType is checked against
        ' the definition Id.
        If Me._propertyBags.FileType <> "WizardTemplate" Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplate, New String() {templateFileName})
        If Me._propertyBags.SubType <> wizardDefinition.Id Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplateType, New String() {templateFileName})
        ' Inherited properties and the type name are applied again because the loaded collection
        ' replaced the one the base constructor prepared.
        _propertyBags.CopyPropertiesInheritedFromWizardDefinitionToThisTemplate(wizardDefinition)
        _propertyBags.SetTemplatePropertyTypeName(wizardDefinition.Name)
    End Sub

    Public Sub New(ByVal wizardDefinition As WizardDefinition, ByVal templateNode As XmlNode)
        Me.New(wizardDefinition)
        'Create new template file and load the properties bags from the XML template
        Me._propertyBags = New XmlBagCollection(templateNode)
        If Me._propertyBags.FileType <> "WizardTemplate" Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplate)
        If Me._propertyBags.SubType <> wizardDefinition.Id Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplateType)
        _propertyBags.CopyPropertiesInheritedFromWizardDefinitionToThisTemplate(wizardDefinition)
        _propertyBags.SetTemplatePropertyTypeName(wizardDefinition.Name)
    End Sub

    Public Sub New(ByVal wizardDefinition As WizardDefinition, ByVal xmlBags As XmlBagCollection)
        Me.New(wizardDefinition)
        'Create new template file and load the properties bags from the XML template
        Me._propertyBags = xmlBags.Clone
        If Me._propertyBags.FileType <> "WizardTemplate" Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplate)
        If Me._propertyBags.SubType <> wizardDefinition.Id Then Throw New WizardManagementException(WizardManagementExceptionType.InvalidWizardTemplateType)
        _propertyBags.CopyPropertiesInheritedFromWizardDefinitionToThisTemplate(wizardDefinition)
        _propertyBags.SetTemplatePropertyTypeName(wizardDefinition.Name)

    End Sub

    'Specil constructor to use by the replay the run with the help of the ICR file
    Public Sub New(ByVal loadFrom As DataManager)

        Dim propertyBagTemp As XmlBagCollection
        Dim wizardType As String = ""
        Dim fallbackHandlerStream As String = ""

        ' Rebuilds a service from a result file for replay. The template comes from the WizardTemplate
        ' stream and the results from the WizardResults stream. If neither stream is present, the
        ' wizard type stays empty, and the definition, wizard instance and RunSettings all stay
        ' Nothing.
        If loadFrom.GetDataReader.AppDataStreams.ContainsKey(Solrato.Data.DataManagementBase.AppDataStreams.WizardTemplate) Then
            propertyBagTemp = XmlBagCollection.CreateFromXMLData(DirectCast(loadFrom.GetDataReader.AppDataStreams.Item(Solrato.Data.DataManagementBase.AppDataStreams.WizardTemplate), AppDataStreamItemBase).StreamData)
            propertyBagTemp.MemberOfResultFileName = loadFrom.FileName

            Me._propertyBags = propertyBagTemp
            wizardType = propertyBagTemp.SubType
        Else
            Me._propertyBags = Nothing
        End If

        If loadFrom.GetDataReader.AppDataStreams.ContainsKey(Solrato.Data.DataManagementBase.AppDataStreams.WizardResults) Then
            propertyBagTemp = XmlBagCollection.CreateFromXMLData(DirectCast(loadFrom.GetDataReader.AppDataStreams.Item(Solrato.Data.DataManagementBase.AppDataStreams.WizardResults), AppDataStreamItemBase).StreamData)
            propertyBagTemp.MemberOfResultFileName = loadFrom.FileName

            Me._resultPropertyBags = propertyBagTemp
            ' The template's SubType names the wizard. The results' SubType is used only when
            ' there is no template stream.
            If wizardType Is Nothing OrElse wizardType = "" Then
                wizardType = propertyBagTemp.SubType
            End If
            fallbackHandlerStream = propertyBagTemp.FallbackHandler
        Else
            Me._resultPropertyBags = Nothing
        End If


        If Not wizardType Is Nothing AndAlso Not wizardType = "" Then
            ' Get the original wizarddefinition the result was created with
            If ApplicationManager.Wizards.ContainsWizard(wizardType) Then
                Me._wizardDefinition = ApplicationManager.Wizards.GetWizard(wizardType)
            ElseIf ApplicationManager.Tools.ContainsWizard(wizardType) Then
                Me._wizardDefinition = ApplicationManager.Tools.GetWizard(wizardType)
            ElseIf ApplicationManager.MenuTools.ContainsWizard(wizardType) Then
                Me._wizardDefinition = ApplicationManager.MenuTools.GetWizard(wizardType)
            ElseIf ApplicationManager.ServiceTools.ContainsWizard(wizardType) Then
                Me._wizardDefinition = ApplicationManager.ServiceTools.GetWizard(wizardType)
            ElseIf fallbackHandlerStream <> "" Then
                'Fallback wizard category, unknown an not registerd wizard, wizard information was written as 
                'fall back save in the ICR before
                ' make a dummy WizardDefinition item
                Me._wizardDefinition = New WizardDefinition("_fallbackHandler", fallbackHandlerStream)
            Else
                ' There is really no condition to be in, but just for safety!
                Me._wizardDefinition = Nothing
            End If

            ' Here we do need a wizarddefinition to be able to replay it.
            If Me._propertyBags Is Nothing AndAlso Not Me._resultPropertyBags Is Nothing Then
                ' This block is reached only when at least one stream was read. After this step
                ' both collections therefore exist, and the AllowPublish assignment below has a
                ' target. A created counterpart takes the SubType of the one that was read.
                Me._propertyBags = New XmlBagCollection("WizardTemplate", Me._resultPropertyBags.SubType)
            ElseIf Me._resultPropertyBags Is Nothing AndAlso Not Me._propertyBags Is Nothing Then
                Me._resultPropertyBags = New XmlBagCollection("WizardResults", Me._propertyBags.SubType)
            End If

            ' We also need a instance of ownedby wizard
            If Not Me._wizardDefinition Is Nothing Then
                Me._ownedByWizard = Me._wizardDefinition.CreateWizardInstance
            Else
                Me._ownedByWizard = Nothing
            End If

            ' We also need a runsettingsinstance
            If Not Me._ownedByWizard Is Nothing Then
                Me._runSettings = New RunSettings(Me._ownedByWizard)
            Else
                Me._runSettings = Nothing
            End If

            ' And make sure it is possible to set the publish property on it
            If Not Me._wizardDefinition Is Nothing Then
                Me._propertyBags.AllowPublish = Me._wizardDefinition.AllowPublish
                ' copy
                _propertyBags.CopyPropertiesInheritedFromWizardDefinitionToThisTemplate(Me._wizardDefinition)
                _propertyBags.SetTemplatePropertyTypeName(Me._wizardDefinition.Name)
            Else
                ' Without a definition, publishing is turned off for the replayed template.
                Me._propertyBags.AllowPublish = False
            End If
        End If ' wizardtype
    End Sub

#End Region

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Returns True when the run may go on, either with the chip as it is or after docking. Returns
    ''' False when the user cancels or when ejecting or docking fails. Offline debug runs skip every
    ''' check.
    ''' </summary>
    Public Function VerifyChipBeforeRun(ByVal parentForm As Form, Optional ByVal runSettings As RunSettings = Nothing) As Boolean

        Dim currentInstrumentState As InstrumentState = InstrumentManager.Instance.InstrumentState
        ' The check is skipped only when the debug flag is set and the instrument is really
        ' offline; an online instrument is always checked.
        Dim offlineMode As Boolean = ControlSoftware.DebugOfflineWizardRun AndAlso Not currentInstrumentState.InstrumentOnline

        If Not offlineMode Then

            ' Get a runsetting instance if the caller doesn't supply one
            If runSettings Is Nothing Then
                runSettings = Me._runSettings
            End If

            ' A wizard that allows undocked runs skips the dialogs only when no chip is docked. A
            ' docked chip is still compared against the required one.
            If currentInstrumentState.ChipState <> ChipState.Docked AndAlso Me._wizardDefinition.AllowUndocked Then
                ' Show wizard undocked, when no chip is docked and the wizard allows it
                Return True
            End If

            Dim requiredChip As String = Nothing
            ' Nothing here means no chip type is required, and any docked chip is accepted below.
            If Not Me.TryGetRequiredChip(requiredChip, runSettings) Then
                requiredChip = Nothing
            End If

            If currentInstrumentState.ChipState = ChipState.Docked Then
                If String.IsNullOrEmpty(requiredChip) Then
                    Return True
                End If
                ' Chip names are compared case-insensitively. A matching docked chip needs no
                ' dialog.
                If String.Compare(currentInstrumentState.Chip.InternalChipName, requiredChip, True) = 0 Then
                    Return True
                End If
            End If

            If currentInstrumentState.ChipState = ChipState.Docked Then
                Dim chipDialogResult As Integer

                If (_wizardMode = Solrato.S200.Control.ApplicationManagement.WizardMode.RunPublished) Then
                    'Variant where none can't be chosen for Run Published     
                    chipDialogResult = ControlSoftware.CustomMessageBox(parentForm, _
                                                                    StringTable.GetString(OneParameterStringResourceId.ChipTypeMustBeInserted, _
                                                                                          ApplicationManager.PossibleChips.GetChipDisplayName(requiredChip)), _
                                                                    StringTable.GetString(StringResourceId.ChangechipCancelButtonsPublished), _
                                                                    MessageBoxIcon.Information, _
                                                                    ControlSoftware.CustomMessageBoxDefaultButton.Button1, _
                                                                    1, _
                                                                    1)

                Else
                    'Variant where None can be chosen
                    chipDialogResult = ControlSoftware.CustomMessageBox(parentForm, _
                                                                    StringTable.GetString(OneParameterStringResourceId.ChipTypeMustBeInserted, _
                                                                                          ApplicationManager.PossibleChips.GetChipDisplayName(requiredChip)), _
                                                                    StringTable.GetString(StringResourceId.ChangechipCancelButtons), _
                                                                    MessageBoxIcon.Information, _
                                                                    ControlSoftware.CustomMessageBoxDefaultButton.Button1, _
                                                                    2, _
                                                                    2)


                End If

                ' Result 0 ejects the chip and then falls through to the docking step below.
                ' Result 1 means continue without the required chip.
                Select Case chipDialogResult
                    Case 0 'Change chip
                        If ControlSoftware.EjectChip(parentForm, True) Then
                            'We continue with DockChip below
                        Else
                            Return False
                        End If
                    Case 1 'None
                        If _wizardMode = Solrato.S200.Control.ApplicationManagement.WizardMode.RunPublished Then
                            'The button is not visible in this case => Exit Function as a security measure
                            Return False
                        Else
                            Return True
                        End If
                    Case Else 'Cancel
                        Return False
                End Select
            Else
                ' With no chip docked, button 1 cancels the run; any other answer goes on to
                ' docking.
                If ControlSoftware.CustomMessageBox(parentForm, _
                                      StringTable.GetString(StringResourceId.CannotStartRunNoChipInserted), _
                          StringTable.GetString(StringResourceId.DockchipCancelButtons), _
                          MessageBoxIcon.Information, _
                          ControlSoftware.CustomMessageBoxDefaultButton.Button1, _
                          1, _
                          1) = 1 Then
                    Return False
                End If
            End If

            'Dock the chip
            If ControlSoftware.InsertChip(parentForm, requiredChip, True) = False Then
                'Failed!
                Return False
            Else
                ' Chip was inserted!
                Return True
            End If
        Else
            'when in offline mode don't allways give the cancel, the user has to answer to close info
            Return True

        End If

    End Function

    ''' <summary>
    ''' Does nothing without a wizard or MDL code, so an earlier parser and its estimates stay in
    ''' place.
    ''' </summary>
    Public Sub CalculateTimeAndBufferconsumtion()
        If Not Wizard Is Nothing Then
            Dim mdlcode As String = Wizard.GetMdlCode

            If Not String.IsNullOrEmpty(mdlcode) Then
                CalculateTimeAndBufferconsumtion(mdlcode)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disposes the previous parser before creating the next, so only one parser is held at a time.
    ''' Parse errors are shown to the user rather than thrown to the caller.
    ''' </summary>
    Public Sub CalculateTimeAndBufferconsumtion(ByVal mdlCode As String)

        Try
            If Not _timeandBufferParser Is Nothing Then
                _timeandBufferParser.Dispose()
                _timeandBufferParser = Nothing
            End If
            Me._timeandBufferParser = New MethodParser
            _timeandBufferParser.ParseMethod(mdlCode)

        Catch ex As Exception
            ExceptionManager.Instance.ShowDialog(ControlSoftware.MainForm, ex)
        End Try

    End Sub

#Region " Wizard setup "

    Public Sub SetupInitialWizardPosition(ByVal maxFormWidth As Integer, ByVal maxFormHeight As Integer)
        Try
            'Keep max form size, wizard dialog size won't change, but screen size may change
            '=> maxFormSize and formPosition:
            '   defined if first dialog is shown
            '   re-calculated upon screen size change
            '=> calculated real formPosition every time a dialog is shown
            Me._maxFormSize = New Size(maxFormWidth, maxFormHeight)
            ' Forces the next SetWizardPosition to compute the corner again from the main form
            ' instead of reusing the saved one.
            Me._firstWizardDialog = True
        Catch sysException As System.Exception
            ControlSoftware.ShowExceptionMessage(sysException)
        End Try
    End Sub

    Friend Sub SetPublishedProcedure(ByVal runProcedure As RunProcedureItem)
        _publishedProcedure = runProcedure
    End Sub

    Public Sub SetWizardPosition(ByVal wizardDialog As Form)
        Try
            wizardDialog.StartPosition = FormStartPosition.Manual

            'Get current main form, whether we are being called as result of ctrl+f11 or 'Show Procedures'
            Dim parentForm As Form = ControlSoftware.MainForm
            'Get screen information for current screen
            Dim currentScreen As Screen = Screen.FromHandle(parentForm.Handle)
            ' Recorded so that SaveWizardPosition accepts a position only from this dialog.
            Me._lastWizardDialogHandle = wizardDialog.Handle
            If Me._firstWizardDialog Then
                'Special handling for the first wizard dialog
                'Size and position is taken from this one for next dialog *unless* it's too large for the current screen

                Me._firstWizardDialog = False

                'Calculate bottom right corner of next dialog (center of main form)
                Dim r As Rectangle
                If parentForm.WindowState = FormWindowState.Minimized Then
                    'Special handling for minimized Main Form
                    r = currentScreen.WorkingArea
                Else
                    'Left and top of main form not always correct if minimized, thus the outer r and if above.
                    r = parentForm.DesktopBounds
                End If
                ' The first corner centres the first dialog on the main form. With the form at
                ' Left 100 and Width 1000 and a dialog 400 wide, X = 100 + 500 + 200 = 800, so the
                ' dialog spans 400 to 800 around the form centre at 600.
                Me._formBottomRightLocation.X = r.Left + r.Width \ 2 + wizardDialog.Width \ 2
                Me._formBottomRightLocation.Y = r.Top + r.Height \ 2 + wizardDialog.Height \ 2

                If Me._formBottomRightLocation.X < (currentScreen.WorkingArea.Left + Me._maxFormSize.Width) Then
                    Me._formBottomRightLocation.X = currentScreen.WorkingArea.Left + Me._maxFormSize.Width
                End If

                If Me._formBottomRightLocation.Y > (currentScreen.WorkingArea.Bottom + Me._maxFormSize.Height) Then
                    Me._formBottomRightLocation.Y = currentScreen.WorkingArea.Bottom - Me._maxFormSize.Height
                End If
            End If

            Dim newLocation As Point
            ' Every step is anchored by its bottom-right corner, so dialogs of different sizes
            ' keep their buttons in the same screen spot. For example, a 400 x 300 dialog with the
            ' corner at (800, 600) is placed at (400, 300).
            newLocation.X = Me._formBottomRightLocation.X - wizardDialog.Width
            newLocation.Y = Me._formBottomRightLocation.Y - wizardDialog.Height

            ' Right and bottom are clamped before left and top. A dialog larger than the working
            ' area therefore ends up aligned to the top-left edge, not pushed off screen to the
            ' left or top.
            If newLocation.X + wizardDialog.Width > currentScreen.WorkingArea.Right Then
                'Center of AppManagerForm is to the right => make sure the wizard doesn't continue to the right of the screen
                newLocation.X = currentScreen.WorkingArea.Right - wizardDialog.Width
            End If
            'Make sure the wizard doesn't continue to the left of the screen'
            If newLocation.X < currentScreen.WorkingArea.Left Then newLocation.X = currentScreen.WorkingArea.Left

            If newLocation.Y + wizardDialog.Height > currentScreen.WorkingArea.Bottom Then
                'Make sure the wizard doesn't continue to the bottom of the screen
                newLocation.Y = currentScreen.WorkingArea.Bottom - wizardDialog.Height
            End If
            'Make sure the wizard doesn't continue to the top of the screen
            If newLocation.Y < currentScreen.WorkingArea.Top Then newLocation.Y = currentScreen.WorkingArea.Top

            'And then move the wizard
            wizardDialog.Location = newLocation
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region

    Public Sub SaveWizardPosition(ByVal wizardDialog As Form)

        ' Only the dialog last placed by SetWizardPosition updates the shared corner, so another
        ' or older dialog closing cannot move where the next step appears.
        If wizardDialog.Handle.ToInt32 = Me._lastWizardDialogHandle.ToInt32 Then
            Me._formBottomRightLocation.X = wizardDialog.Left + wizardDialog.Width
            Me._formBottomRightLocation.Y = wizardDialog.Top + wizardDialog.Height
        End If
    End Sub

    ''' <summary>
    ''' Lays out the standard footer of a wizard form, finding buttons by name. _helpButton must
    ''' exist. _nextButton needs _closeButton and _backButton needs _nextButton, because each is
    ''' placed relative to the other. Other buttons get the standard height and at least the
    ''' standard width, but keep their horizontal position.
    ''' </summary>
    Public Shared Sub SetupWizardButtonPositions(ByVal panel As Panel)
        Dim nextButton As Button = Nothing
        Dim backButton As Button = Nothing
        Dim closeButton As Button = Nothing
        Dim helpButton As Button = Nothing
        Dim menuButtonControl As MenuButton = Nothing
        Dim extended As Boolean = False
        Dim numButtons As Integer = 0

        Try
            'Hardcoded panel width and placement on form bottom! (Default template settings)
            panel.Height = 39  'Form is drawn with only half of the panel outside the form!
            panel.Left = 0
            panel.Top = panel.FindForm.ClientSize.Height - panel.Height
            panel.Width = panel.FindForm.ClientSize.Width

            'Hardcoded button width and THE height!!
            Dim buttonSize As Size = New Size(75, 23)
            ' With the 39 px panel and 23 px buttons, the button top is 39 - 8 - 23 = 8.
            Dim buttonTop As Integer = panel.Height - 8 - buttonSize.Height 'Places the line between the buttons and the rest of the form 8 pixels from panel bottom

            'Default template has four hardcoded buttons
            For Each item As System.Windows.Forms.Control In panel.Controls
                If TypeOf item Is Button Then
                    ' numButtons counts Button controls only, not the MenuButton, and the tab
                    ' indexes are derived from it. With four buttons, help, back, next and close
                    ' get tab indexes 0 to 3.
                    numButtons += 1

                    extended = False
                    'Check default buttons
                    If String.Compare(item.Name, "_helpButton") = 0 Then
                        helpButton = DirectCast(item, Button)
                    ElseIf String.Compare(item.Name, "_backButton") = 0 Then
                        backButton = DirectCast(item, Button)
                    ElseIf String.Compare(item.Name, "_nextButton") = 0 Then
                        nextButton = DirectCast(item, Button)
                    ElseIf String.Compare(item.Name, "_closeButton") = 0 Then
                        closeButton = DirectCast(item, Button)
                    Else
                        extended = True
                    End If

                    'Hardcode button size and height
                    item.Top = buttonTop
                    If extended Then
                        item.Height = buttonSize.Height
                        item.Width = System.Math.Max(buttonSize.Width, item.Width)
                    Else
                        item.Size = buttonSize
                    End If

                ElseIf TypeOf item Is MenuButton Then
                    menuButtonControl = DirectCast(item, MenuButton)
                    item.Top = buttonTop
                    item.Size = buttonSize
                End If
            Next

            'Set the left edges of the buttons
            helpButton.Left = 8 'Far to the left!
            helpButton.TabIndex = 0

            If Not menuButtonControl Is Nothing Then
                menuButtonControl.Left = helpButton.Left + buttonSize.Width + 7 'One button width + 3/16" gap
                menuButtonControl.TabIndex = numButtons - 3
            End If

            If Not closeButton Is Nothing Then
                ' The buttons are chained from right to left. On a 500 px panel, close sits at 500
                ' - 8 - 75 = 417, next at 417 - 7 - 75 = 335, and back at 335 + 1 - 75 = 261,
                ' overlapping next by one pixel.
                closeButton.Left = panel.Width - 8 - buttonSize.Width 'Far to the right!
                closeButton.TabIndex = numButtons - 1
            End If

            If Not nextButton Is Nothing Then
                nextButton.Left = closeButton.Left - 7 - buttonSize.Width 'Touching
                nextButton.TabIndex = numButtons - 2
            End If

            If Not backButton Is Nothing Then
                backButton.Left = nextButton.Left + 1 - buttonSize.Width 'Touching (With a slight overlap!)
                backButton.TabIndex = numButtons - 3
            End If

        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#Region "Runs wizard UI step and gathers it's results"
    '
    '   Runs wizard UI step and gathers it's results
    '
    '   This function doesn't show the UI, that is responsibility of caler
    '
    '   Input:
    '       wizardMode  -   if 'Run' - 'build' is called immidiatly when starting of UI
    '       wizardDialog-   wizrd step object
    '   Result:
    '       Ret         -   NEXT if new step can be executed, CLOSE if execution is stoped, BACK if execution is interupted,
    '                       BACK can't be set now!
    Public Function EditOrBuild( _
            ByRef wizardMode As WizardMode, _
            ByVal wizardDialog As IWizardDialog _
            ) As WizardReturnValue
        Try
            Dim mustShowDialog As Boolean = False
            Dim reason As String = Nothing

            ' In Run mode the dialog is always shown. In other modes the step is built silently
            ' from the bag. The dialog is then shown only when the bag cannot be read, or when
            ' VerifyAndBuild fails after its reason is shown. Once the dialog is shown, the
            ' caller's mode becomes Edit. If anything throws, the exception is shown and the Next
            ' already assigned here is returned.
            EditOrBuild = WizardReturnValue.Next
            If wizardMode = Solrato.S200.Control.ApplicationManagement.WizardMode.Run Then
                mustShowDialog = True
            End If
            If mustShowDialog = False Then

                wizardDialog.InitializeControls()
                If wizardDialog.BagIO(BagIODirection.FromBag) Then
                    If Not wizardDialog.VerifyAndBuild(reason) Then
                        ControlSoftware.MessageBox(reason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        mustShowDialog = True
                    End If
                Else
                    mustShowDialog = True
                End If
            End If
            If mustShowDialog Then
                EditOrBuild = wizardDialog.DoModal()
                wizardMode = Solrato.S200.Control.ApplicationManagement.WizardMode.Edit
            End If
        Catch sysException As System.Exception
            ControlSoftware.ShowExceptionMessage(sysException)
        End Try
    End Function

#End Region

#Region " Starting And Running MDL Method "

    ''' <summary>
    ''' Pumps pending window messages and yields 1 ms. Any event handler can run during the call,
    ''' including ones that call back into this service.
    ''' </summary>
    Public Sub DoEventsAndSleep()
        Application.DoEvents()
        Thread.Sleep(1)
    End Sub

    Public Enum WizardStates
        InStartWizard
        RunningMethod
        InOnRunReady
        InShowWizardResults
        Closed
        Unknown
    End Enum

    Public Function ShowPrepareRunWizardSteps(ByVal mdlMethod As MDLMethod, _
                                              Optional ByVal runSettings As RunSettings = Nothing, _
                                              Optional ByVal showCyclerunListDelegate As SystemPreparation.DelagateShowCycleRunList = Nothing, _
                                              Optional ByVal dataCollectionRate As Integer = -1 _
                                             ) As WizardReturnValue
        ' Runs the system preparation, rack positions and prepare run steps in that order,
        ' followed by result file setup. Back from a step jumps to the label of the step before
        ' it. A skipped step passes DoBack on to the step before it, and Back from the first shown
        ' step returns Back to the caller. Next is returned only after all steps have finished.
        Dim DoBack As Boolean = False

        ' Allow the override of the default crunsettings, default is to use the wizardinstance runsetting property
        If runSettings Is Nothing Then
            runSettings = Me._runSettings
        End If

        'Dont show the wizardstep if the dir is enabeld and have been shown before
        Dim showSystemPreparation As Boolean = runSettings.SystemPreparation.Enabled AndAlso Not runSettings.SystemPreparation.WizardStepAlreadyDisplayed

        'Wrap the steps in the wizard order in the goto target(used for the back button clicked)
        'Rule 1: # show only the next step, if not, rerun step in the first list loop, # add the steps in incressing order #
        'Rule 2: # Neste step except positions are always defined thats way all loops are dependent of the previews ones!
        '            and the jump back return statent are called after the previews loop!
Begin:

        'First the possible loops
        'Wizardstep system preparation
        'a Back click target is set to this step, if a back button it done the outer most return
        '  statement is used
        Dim retValue As WizardReturnValue
        'first the step systempreparation
        If showSystemPreparation Then

            'If in servicemode and the systempreparation wizardstep is diable can the user go back in the wizard
            'if it is enabel can back not be used from the first sampleprep step (place samples in rack pos., is this a good way to do it?
            If DoBack AndAlso _wizardMode = Solrato.S200.Control.ApplicationManagement.WizardMode.RunPublished Then
                'Back is disabled by the wizard template 
                Return WizardReturnValue.Back
            End If

            ' Cleared only after the RunPublished check above. In that mode, Back returns to the
            ' caller instead of showing system preparation again.
            DoBack = False
            retValue = Solrato.S200.Control.ApplicationManagement.SystemPreparationWizardStep.DoModal(Me, runSettings, mdlMethod, showCyclerunListDelegate)

            Select Case retValue
                Case WizardReturnValue.Back
                    Return WizardReturnValue.Back
                Case WizardReturnValue.Close
                    Return WizardReturnValue.Close
            End Select

        Else
            If DoBack Then
                ' Can't happen now, can happen if this is the first step and someone sets Back to True in the places samples wizard step
                Return WizardReturnValue.Back
            End If
        End If

' The estimates are recalculated every time this step is reached, so they follow changes made in
' system preparation.
steppositions:

        'set new buffervolume info of view
        CalculateTimeAndBufferconsumtion()

        'second only show the next step, if not, rerun step in the first list loop
        'wizardstep positions
        If mdlMethod.IsAnyPositionsUsed Then

            'Reset goBack value, but don't alloiw a go Backwarde to the First loop, that is the next target loop
            DoBack = False
            Dim positionsRet As WizardReturnValue
            positionsRet = _
                Solrato.S200.Control.ApplicationManagement.RackPositionsWizardStep.DoModal(Me, runSettings, mdlMethod)
            'show next
            Select Case positionsRet
                Case WizardReturnValue.Back
                    DoBack = True
                    GoTo Begin
                Case WizardReturnValue.Close
                    Return WizardReturnValue.Close
            End Select
        Else
            ' With no positions step, Back passes straight on to the system preparation step.
            If DoBack Then
                GoTo Begin
            End If
        End If

stepPrepareRun:

        ' Show prepare run step
        If runSettings.ShowPrepareRunWizardStep Then
            ' Reset goBack value, but don't allow goBackwards to the First, Second loop, that is the next target loop
            DoBack = False
            Dim prepareRunRet As WizardReturnValue
            prepareRunRet = _
                PrepareRunWizardStep.DoModal(Me, runSettings, dataCollectionRate)
            ' Show next
            Select Case prepareRunRet
                Case WizardReturnValue.Back
                    DoBack = True
                    GoTo steppositions
                Case WizardReturnValue.Close
                    Return WizardReturnValue.Close
            End Select
        Else
            If DoBack Then
                GoTo steppositions
            End If
        End If

        ' Check/set Results datamanager
        If runSettings.RunGeneratesResultFile Then
            ' Reset goBack value, but don't allow goBackwards to the First, Second or Third loop, that is the next target loop
            DoBack = False

            ' When appending, RunSettings must already carry a DataManager; otherwise the check
            ' below sends the user back to the prepare run step.
            If runSettings.AppendRunToExistingResultFile = False Then
                ' Create new empty datamanager
                runSettings.DataManager = ControlSoftware.PrepareNewRunDataManager(ControlSoftware.MainForm)
            End If

            If runSettings.DataManager Is Nothing Then
                ' Resultfile was not opened, can't run
                ' Back to prepareruransettings
                DoBack = True
                GoTo stepPrepareRun
            End If
        End If

        ' Prepare method lines
        If runSettings.SystemPreparation.Enabled Then
            ' Generate the commands from system preparation
            ' Do this at the very end since it now also needs to consider the chip row types
            ' Which are defined in the positioning step
            runSettings.SystemPreparation.PrepareMethodLinesAfterPositioning(mdlMethod, _ownedByWizard.RequiresHighDataSamplingRate)
        End If

        ' Reached only after every shown step returned Next and, when a result file is generated,
        ' a DataManager is set.
        Return WizardReturnValue.Next

    End Function

    Public Function DebugStartOrViewMethodWizardStep(ByVal methodText As String) As WizardReturnValue
        Return ControlSoftware.DebugStartOrViewMethodWizardStep(methodText)
    End Function

    Public Function CreateMDLMethod() As MDLMethod
        Return New MDLMethod(InstrumentManager.Instance.CommandConfiguration, Me._runSettings, InstrumentManager.Instance.NeedlesConfiguration)
    End Function

    '   Starts execution of metod run
    '
    '   Input:
    '       mdlMethodText   -   XML code of run command file
    '   Output:
    '       MDL code run by SPM and Robot server
    Public Function StartMDLMethod(ByVal mdlMethodText As String, Optional ByVal allowStartWithoutChip As Boolean = False) As Boolean
        'Perform the run

        'Reset abort flag
        Me._aborted = False

        ' Clearing the abort flag first keeps an abort from an earlier run from marking this run
        ' as aborted. Only this overload passes allowStartWithoutChip.
        Return ControlSoftware.StartMDLMethod(mdlMethodText, _
                                              Me._wizardDefinition.Id, _
                                              Me._wizardDefinition.Name, _
                                              Me._runSettings, _
                                              Me, _
                                              allowStartWithoutChip)
    End Function

    Public Function StartMDLMethod(ByVal mdlMethodText As String, ByVal runSettings As RunSettings) As Boolean
        'Perform the run

        'Reset abort flag
        Me._aborted = False

        ' Uses the RunSettings given by the caller instead of the service's own, with the wizard
        ' definition's Id and Name.
        Return ControlSoftware.StartMDLMethod(mdlMethodText, _
                                              Me._wizardDefinition.Id, _
                                              Me._wizardDefinition.Name, _
                                              runSettings, _
                                              Me)
    End Function

    ' Used when actually running a published procedure.
    Public Function StartMDLMethod(ByVal mdlMethodText As String, ByVal internalRunTypeId As String, ByVal runTypeNameThatWillBeDisplayed As String, Optional ByVal runSettings As RunSettings = Nothing) As Boolean

        ' Allow the override of the default runsettings, default is to use the wizardinstance runsetting property
        If runSettings Is Nothing Then
            runSettings = Me._runSettings
        End If

        'Reset abort flag
        Me._aborted = False

        ' The run type Id and the name shown come from the caller rather than from the wizard
        ' definition.
        Return ControlSoftware.StartMDLMethod(mdlMethodText, _
                                              internalRunTypeId, _
                                              runTypeNameThatWillBeDisplayed, _
                                              runSettings, _
                                              Me)
    End Function

#End Region

#Region " Saving Template And Results "

    Public Function IsTemplateAvailabe() As Boolean
        ' OrElse stops at a missing collection, so the definition is read only when bags exist. A
        ' template counts as available only when it has at least one bag.
        If Me._propertyBags Is Nothing OrElse Me._wizardDefinition.TemplateFileType = TemplateFileTypes.None Then
            ' The propertybags must also exists
            Return False
        End If
        ' the properties option, does template have data!
        Return (Me._propertyBags.Count > 0)
    End Function

    Public Function IsResultsAvailable() As Boolean
        If Me._resultPropertyBags Is Nothing Then
            Return False
        End If
        ' the properties option, does results have data!
        Return (Me._resultPropertyBags.Count > 0)
    End Function

    Public Function SaveTemplate(ByVal parent As Form) As Boolean
        'If no file associated with the template
        Try
            ' Save As is forced when the template has no file name, came from a result file, or
            ' its path fails either the method or the wizard template location check. Only
            ' otherwise is it saved in place.
            If Me._propertyBags.FileName = "" OrElse Me._propertyBags.IsMemberOfResultFile OrElse _
               Not ControlSoftware.IsMethodLocationValid(Me._propertyBags.FileName) OrElse Not ControlSoftware.IsWizardTemplateLocationValid(Me._propertyBags.FileName) Then

                If Me.SaveTemplateAs(parent) = DialogResult.Cancel Then
                    Return False
                Else
                    Return True
                End If

            Else

                _propertyBags.Save()
                Return True

            End If

        Catch uAccessException As UnauthorizedAccessException
            ' There is no Return here, so this path returns False.
            ControlSoftware.MessageBox(parent, StringTable.GetString(StringResourceId.UnauthorizedFileAccess), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch sysException As System.Exception
            ControlSoftware.ShowExceptionMessage(parent, sysException)
            Return False

        End Try
    End Function

    Public Function SaveTemplateAs(ByVal parent As Form) As DialogResult

        Dim saveAsDialog As New SaveFileDialog

        Try
            With saveAsDialog
                .Title = StringTable.GetString(StringResourceId.SaveMethodAsTitle)
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = Me._wizardDefinition.TemplateExtension

                'If method use method default filter (*.mdl) else use template file type (*.wizard)
                If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.Method Then
                    .Filter = StringTable.GetString(StringResourceId.MethodFileType) & "|*." & Me._wizardDefinition.TemplateExtension
                    .InitialDirectory = ControlSoftware.CurrentMethodDirectory
                Else
                    .Filter = StringTable.GetString(StringResourceId.TemplateFileType) & "|*." & Me._wizardDefinition.TemplateExtension
                    .InitialDirectory = ControlSoftware.CurrentWizardTemplateDirectory
                End If

                .OverwritePrompt = True
                .ValidateNames = True
                .FileName = Me._propertyBags.FileName
            End With

            Dim result As DialogResult
            Try
                'Check if user try to save in the wrong dir
                AddHandler saveAsDialog.FileOk, AddressOf saveAsDialog_FileOK
                result = CloseableCommonDialog.ShowCommonDialog(parent, saveAsDialog)

            Finally
                RemoveHandler saveAsDialog.FileOk, AddressOf saveAsDialog_FileOK
            End Try
            ' Runs even after Cancel, so the current directory at that point is remembered as the
            ' start folder for the next dialog.
            If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.Method Then
                ControlSoftware.CurrentMethodDirectory = Environment.CurrentDirectory
            Else
                ControlSoftware.CurrentWizardTemplateDirectory = Environment.CurrentDirectory
            End If

            ' After a successful save this Select ends without a Return, so the function returns
            ' DialogResult.None. Callers treat every value except Cancel as saved.
            Select Case result
                Case DialogResult.OK
                    Me._propertyBags.Save(saveAsDialog.FileName)
                    Me.SetWizardCaption(parent)
                Case DialogResult.Cancel
                    Return DialogResult.Cancel
                Case Else
                    Return DialogResult.Abort
            End Select

        Catch uAccessException As UnauthorizedAccessException
            ControlSoftware.MessageBox(parent, StringTable.GetString(StringResourceId.UnauthorizedFileAccess), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return DialogResult.Cancel

        Catch sysException As System.Exception
            ControlSoftware.ShowExceptionMessage(parent, sysException)
            Return DialogResult.Cancel

        End Try

    End Function

    ''' <summary>
    ''' FileOk handler. Setting e.Cancel keeps the dialog open so the user can choose another name.
    ''' With the GxP package installed, a wrong location is refused outright; otherwise the user may
    ''' confirm it with OK.
    ''' </summary>
    Private Sub saveAsDialog_FileOK(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)


        Dim saveDialog As SaveFileDialog = Nothing

        Try
            saveDialog = DirectCast(sender, SaveFileDialog)

            'Check if user try to save in the wrong dir
            If ControlSoftware.IsGxpPackageInstalled Then
                If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.Method Then

                    If Not ControlSoftware.IsMethodLocationValid(saveDialog.FileName) Then
                        ControlSoftware.MessageBox(StringTable.GetString(OneParameterStringResourceId.SaveInIncorrectMethodDirectoryNotAllowed, ControlSoftware.MethodRootDirectory), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Return
                    End If

                ElseIf Not ControlSoftware.IsWizardTemplateLocationValid(saveDialog.FileName) Then
                    ControlSoftware.MessageBox(StringTable.GetString(OneParameterStringResourceId.SaveInIncorrectWizardTemplateDirectoryNotAllowed, ControlSoftware.MethodRootDirectory), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    e.Cancel = True
                    Return
                End If

            Else

                If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.Method Then

                    If Not ControlSoftware.IsMethodLocationValid(saveDialog.FileName) Then
                        If ControlSoftware.MessageBox(StringTable.GetString(StringResourceId.SaveInIncorrectMethodDirectoryWarning), _
                                                      MessageBoxButtons.OKCancel, _
                                                      MessageBoxIcon.Exclamation) = DialogResult.Cancel Then

                            e.Cancel = True
                            Return
                        End If
                    End If

                Else

                    If Not ControlSoftware.IsWizardTemplateLocationValid(saveDialog.FileName) Then

                        If ControlSoftware.MessageBox(StringTable.GetString(StringResourceId.SaveInIncorrectWizardTemplateDirectoryWarning), _
                                                      MessageBoxButtons.OKCancel, _
                                                      MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                            e.Cancel = True
                            Return
                        End If

                    End If
                End If

            End If

            'Check if the path is not to long
            If Not SaveFileDialogAPI.CheckFilePathLength(saveDialog.FileName) Then
                ' 240 is passed as the limit shown in the message. Paths rejected by
                ' CheckFilePathLength and paths that throw PathTooLongException get the same
                ' message.
                ControlSoftware.MessageBox(StringTable.GetString(OneParameterStringResourceId.FilePathToLong, 240), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
            End If

        Catch ex As System.IO.PathTooLongException
            'The path is only to long because the file name exceeds the 260 limits
            'path only return false if path is longer then 248 characters
            'extract path and filename and check if length is less then 260
            ControlSoftware.MessageBox(StringTable.GetString(OneParameterStringResourceId.FilePathToLong, 240), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            'Don't allow valid folder + to long filename 
            e.Cancel = True

        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the wizard may close. No prompt is shown for wizards without a template,
    ''' in RunPublished mode, or when the template is unchanged.
    ''' </summary>
    Public Function CloseAndSaveChangesInTemplatePrompt(ByVal parent As Form) As Boolean
        If Me._wizardDefinition.TemplateFileType = TemplateFileTypes.None Then Return True
        If Me._wizardMode = WizardMode.RunPublished Then Return True
        If Not Me._propertyBags.Dirty Then Return True
        Try
            'First, prompt for save template
            'Changes made to the template during the run of the wizard, should be saved
            'mentioned that it is changes in the template, thats maby something the user wont change then
            Dim messageResourceId As StringResourceId
            If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.WizardTemplate Then
                messageResourceId = StringResourceId.SaveChangesInWizardTemplatePrompt
            Else
                messageResourceId = StringResourceId.SaveChangesInMethodPrompt
            End If

            Dim buttonIndex As Integer = ControlSoftware.CustomMessageBox(parent, StringTable.GetString(messageResourceId), StringTable.GetString(StringResourceId.SaveChangesInTemplateOrMethodButtons), [Global].HelpTopics.ApplicationManagement_QuerySave.ToString, MessageBoxIcon.Exclamation, ControlSoftware.CustomMessageBoxDefaultButton.Button3, 3, 2)
            ' Button 0 saves in place, 1 saves under a new name, and 2 closes without saving. Any
            ' other result keeps the wizard open.
            Select Case buttonIndex
                Case 0
                    If Me.SaveTemplate(parent) Then
                        Return True
                    Else
                        Return False
                    End If
                Case 1
                    Select Case Me.SaveTemplateAs(parent)
                        Case DialogResult.OK
                            Return True
                        Case DialogResult.Cancel
                            Return False
                        Case Else
                            ' SaveTemplateAs returns DialogResult.None after a successful save, so
                            ' this branch also means saved.
                            Return True
                    End Select
                Case 2
                    Return True
                Case Else
                    Return False
            End Select
        Catch sysException As System.Exception
            ControlSoftware.ShowExceptionMessage(parent, sysException)
            Return False
        End Try
    End Function

#End Region

#Region " Public Wizard Utility Function "

    Public Sub SetWizardCaption(ByVal wizardForm As Form)
        Dim caption As String = wizardForm.Text
        Dim index As Integer = caption.IndexOf(" - ")
        If index >= 0 Then
            caption = caption.Substring(index + " - ".Length)
        End If
        Dim fileName As String
        If Me._propertyBags.FileName = "" Then
            fileName = Me._wizardDefinition.Name
        Else
            fileName = System.IO.Path.GetFileNameWithoutExtension(Me._propertyBags.FileName)
        End If
        fileName &= " - " & caption
        wizardForm.Text = fileName
    End Sub

#Region " Inspection setup "

    Public Function DefaultChipBagIO( _
        ByVal direction As BagIODirection, _
        ByVal comboBox As System.Windows.Forms.ComboBox) As Boolean

        ' existed is read before GetOrCreateXmlBag, which creates the chip bag when it is missing.
        ' The return value tells whether the template already had one.
        Dim existed As Boolean = Me._propertyBags.ContainsBag(CHIP_BAG)
        Dim chipBag As XmlBag = Me._propertyBags.GetOrCreateXmlBag(CHIP_BAG)
        If direction = BagIODirection.FromBag Then
            comboBox.Items.Clear()
            For Each possibleChip As Chip In ApplicationManager.PossibleChips
                If Not (Me.Wizard.DisallowedChips.Contains(possibleChip.Name)) Then
                    comboBox.Items.Add(possibleChip)
                End If
            Next
            Dim defaultChipName As String = ""

            'The chiptype is no longer given by the template file but the actual chip in the instrument
            Dim ist As InstrumentState = InstrumentManager.Instance.InstrumentState
            If ist.InstrumentOnline AndAlso ist.ChipState = ChipState.Docked Then
                defaultChipName = ist.Chip.InternalChipName
            End If

            ' "Wizard-Disallowed chip should be cheacked abot the actual chip"
            If Not (Me.Wizard.DisallowedChips.Contains(defaultChipName)) Then
                ' A chip saved in the template wins. The docked chip is only the default when the
                ' bag has no value, and the default is empty when nothing is docked.
                comboBox.Text = ApplicationManager.PossibleChips.GetChipDisplayName(chipBag.GetString(CHIP_KEY, defaultChipName))
            End If
        Else
            ' Stores the internal chip name looked up from the display name shown in the box.
            chipBag.SetString(CHIP_KEY, ApplicationManager.PossibleChips.GetNameOfChipWithDisplayName(comboBox.Text))
        End If
        Return (existed)
    End Function

    Public Function ChipBagIO(ByVal direction As BagIODirection, ByVal comboBox As System.Windows.Forms.ComboBox) As Boolean
        Dim existed As Boolean = Me._propertyBags.ContainsBag(CHIP_BAG)
        Dim chipBag As XmlBag = Me._propertyBags.GetOrCreateXmlBag(CHIP_BAG)
        If direction = BagIODirection.FromBag Then
            comboBox.Items.Clear()
            comboBox.DisplayMember = "DisplayName"
            For Each possibleChip As Chip In ApplicationManager.PossibleChips
                If Not (Me.Wizard.DisallowedChips.Contains(possibleChip.Name)) Then
                    comboBox.Items.Add(possibleChip)
                End If
            Next

            ' This is a display name, read from the bag with the docked chip as the default.
            Dim defaultChipName As String = DefaultGetCurrentChipName()

            If Not String.IsNullOrEmpty(defaultChipName) Then
                If ApplicationManager.PossibleChips.ContainsChip(defaultChipName) And Not (Me.Wizard.DisallowedChips.Contains(defaultChipName)) Then
                    comboBox.SelectedItem = ApplicationManager.PossibleChips(defaultChipName)
                Else
                    comboBox.SelectedItem = Nothing
                End If
            Else
                comboBox.SelectedItem = Nothing
            End If

        Else
            Dim selectedChip As Chip = TryCast(comboBox.SelectedItem, Chip)
            ' Nothing is written when no chip is selected, so the earlier bag value stays.
            If selectedChip IsNot Nothing Then chipBag.SetString(CHIP_KEY, selectedChip.Name)
        End If
        Return (existed)
    End Function

    Public Sub RemoveChipSettingsFromTemplate()
        If Me._propertyBags.ContainsBag(CHIP_BAG) Then
            Me._propertyBags.RemoveBag(CHIP_BAG)
        End If
    End Sub

    ' Get the chip to be used in run.
    '
    '   returns:    TRUE    -   Chip shall be used
    '               FALSE   -   Chip is not required in the run type
    '
    '   if TRUE chip name is available in chipName, if false, chipName is set to Nothing
    '
    Friend Function TryGetRequiredChip( _
        ByRef chipName As String, _
        Optional ByVal runSettings As RunSettings = Nothing _
        ) As Boolean

        ' Allow the override of the default crunsettings, default is to use the wizardinstance runsetting property
        If runSettings Is Nothing Then
            runSettings = Me._runSettings
        End If

        ' A chip named in RunSettings overrides the template's chip bag. An empty name from either
        ' source becomes Nothing and the function returns False.
        If runSettings.IsRequiredChipNameDefined Then
            ' The name of the chip required by this run type is defined in the linked Runs protocol.
            chipName = runSettings.RequiredChipName

        ElseIf Me._propertyBags.ContainsBag(CHIP_BAG) Then
            ' Legacy wizard template based run type
            Dim chipBag As XmlBag = Me._propertyBags.GetOrCreateXmlBag(CHIP_BAG)
            chipName = chipBag.GetString(CHIP_KEY, "")
        Else
            ' No bag defined
            chipName = Nothing
        End If

        If String.IsNullOrEmpty(chipName) Then
            chipName = Nothing
            Return False
        Else
            Return True
        End If

    End Function

    Public Function DefaultGetCurrentChipName() As String
        ' Creates the chip bag when it is missing; GetBaggedChipName does the same.
        Dim chipBag As XmlBag = Me._propertyBags.GetOrCreateXmlBag(CHIP_BAG)
        ' Stays empty when the instrument is offline or no chip is docked.
        Dim chipName As String = "" 'otherwise "Not Set"
        Dim ist As InstrumentState = InstrumentManager.Instance.InstrumentState
        If ist.InstrumentOnline AndAlso ist.ChipState = ChipState.Docked Then
            chipName = ist.Chip.InternalChipName
        End If
        Return (ApplicationManager.PossibleChips.GetChipDisplayName(chipBag.GetString(CHIP_KEY, chipName)))
    End Function


    Public Function BaggedChipExists() As Boolean
        Return (Me._propertyBags.ContainsBag(CHIP_BAG))
    End Function

    Public Function GetBaggedChipName(Optional ByVal defaultChipName As String = "") As String
        Dim chipBag As XmlBag = Me._propertyBags.GetOrCreateXmlBag(CHIP_BAG)

        Return (ApplicationManager.PossibleChips.GetChipDisplayName(chipBag.GetString(CHIP_KEY, defaultChipName)))
    End Function

#End Region

#End Region

#End Region

#Region "Template version history"
    '  1 - Historical published wizard name stored in each saved template (used to match against later but changed wizard releases

#End Region

#Region " Print Related functions "

#Region " Wizard template version "

    Public Property WizardVersion() As Integer
        Get
            ' Version 1 is assumed when the template has no version bag.
            Return (Me._propertyBags.GetOrCreateXmlBag(VERSION_BAG).GetInteger(VERSION_KEY, 1))
        End Get
        Set(ByVal Value As Integer)
            ' Save dirty state
            Dim oldDirtyState As Boolean = Me._propertyBags.Dirty

            ' The dirty state is restored afterwards, so stamping the version does not by itself
            ' mark the template as changed or cause the save prompt.
            Me._propertyBags.GetOrCreateXmlBag(VERSION_BAG).SetInteger(VERSION_KEY, Value)

            ' Restore dirty state
            If Not oldDirtyState Then
                Me._propertyBags.Dirty = False
            End If
        End Set
    End Property

#End Region

#Region " Templates print functions "

    Public Sub DefineTemplatePrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration)

        Me._ownedByWizard.DefineTemplatePrintSections(report)

        ' Added after the wizard's own sections, so the prepare run protocol follows them in the
        ' report.
        report.AddReportSection(PREPARERUNPROTOCOL_REPORTSECTION, "Prepare Run Protocol", Nothing, True)

    End Sub

#End Region


#Region " Results and Template print functions "

    Public Sub DefineResultsPrintSections(ByVal report As Solrato.Windows.Forms.ReportControl.ReportConfiguration)
        Me._ownedByWizard.DefineResultsPrintSections(report, Me)
    End Sub


    ''' <summary>
    ''' Fills only the prepare run protocol section; every other section is handed to the wizard
    ''' instance.
    ''' </summary>
    Public Sub DefinePrintSectionDataFromControlSoftware(ByVal e As PrepareReportSectionEventArgs)
        'Here we define standard control software section print information

        If e.ReportSection.ReportSectionName = PREPARERUNPROTOCOL_REPORTSECTION Then
            'Control software is in charge of printing out the prepare run protocol
            With e.Variables
                .SetVariable("PrepareRunProtocolRTF", _
                             PrepareRunWizardStep.GetPrepareRunProtocolInRTFFormat(Me, Me.RunSettings))

                .SetVariable("BufferName.A", Me.RunSettings.GetBufferNameForDisplay(BufferPosition.A))
                .SetVariable("BufferName.B", Me.RunSettings.GetBufferNameForDisplay(BufferPosition.B))
                .SetVariable("BufferName.C", Me.RunSettings.GetBufferNameForDisplay(BufferPosition.C))
                .SetVariable("BufferName.D", Me.RunSettings.GetBufferNameForDisplay(BufferPosition.D))

                Dim volumeString As String
                Dim volume As Integer
                Dim estimateRuntime As TimeSpan
                Dim estimateRuntimeHoursRounded As Integer

                ' Estimates come from the parser when a method was parsed, and otherwise from the
                ' RunSettings strings. With neither, every estimate prints "N/A".
                If Not Me.TimeandBufferParser Is Nothing Then
                    Dim bufferConsumption As Dictionary(Of String, Integer) = Me.TimeandBufferParser.GetAdjustedBufferConsumption()

                    ' Item throws when a key is missing, so the parser result must contain A to D.
                    volume = bufferConsumption.Item("A")
                    volumeString = String.Empty
                    If volume > 0 Then
                        volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                        volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferPlus, 0)
                    End If
                    ' Buffer A always shows the per-day standby estimate, with the run consumption
                    ' in front of it only when that is above zero. B to D show only run
                    ' consumption and stay empty at zero.
                    volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionStandbyEstimation, PrepareRunWizardStep.GetStandbyBufferConsumptionPerDay())
                    .SetVariable("BufferVolumeText.A", volumeString)

                    volume = bufferConsumption.Item("B")
                    volumeString = String.Empty
                    If volume > 0 Then
                        volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                    End If
                    .SetVariable("BufferVolumeText.B", volumeString)

                    volume = bufferConsumption.Item("C")
                    volumeString = String.Empty
                    If volume > 0 Then
                        volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                    End If
                    .SetVariable("BufferVolumeText.C", volumeString)

                    volume = bufferConsumption.Item("D")
                    volumeString = String.Empty
                    If volume > 0 Then
                        volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                    End If
                    .SetVariable("BufferVolumeText.D", volumeString)

                    ' TimeConsumption is passed as seconds. Adding 59 rounds up to the next whole
                    ' minute before display. For example, 61 s becomes 120 s and prints "2 min",
                    ' and 7250 s becomes 7309 s (2 h 1 min 49 s) and prints "2 h  1 min". Zero
                    ' seconds prints "0 min".
                    estimateRuntime = New TimeSpan(0, 0, Me.TimeandBufferParser.TimeConsumption + 59)
                    ' Hours are floored from TotalHours rather than read from the Hours part, so
                    ' long runs print every hour. For example, 90000 s plus 59 prints "25 h  0
                    ' min", not one day and one hour.
                    estimateRuntimeHoursRounded = CInt(System.Math.Floor(estimateRuntime.TotalHours))
                    If estimateRuntimeHoursRounded > 0 Then
                        .SetVariable("EstimatedRunTime", CStr(estimateRuntimeHoursRounded) & " h  " & CStr(estimateRuntime.Minutes) & " min")
                    Else
                        .SetVariable("EstimatedRunTime", CStr(estimateRuntime.Minutes) & " min")
                    End If
                ElseIf Not Me.RunSettings Is Nothing Then


                    If Not Me.RunSettings.EstimatedRunTime Is Nothing Then
                        .SetVariable("EstimatedRunTime", Me.RunSettings.EstimatedRunTime)
                    Else
                        .SetVariable("EstimatedRunTime", "N/A")
                    End If

                    volumeString = String.Empty
                    If Not Me.RunSettings.EstimatedBufferAVolume Is Nothing Then
                        ' Non-numeric or non-positive estimates are skipped, which leaves only the
                        ' standby text for buffer A.
                        If Int32.TryParse(Me.RunSettings.EstimatedBufferAVolume, volume) Then
                            If volume > 0 Then
                                volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                                volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferPlus, 0)
                            End If
                        End If
                    End If

                    volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionStandbyEstimation, PrepareRunWizardStep.GetStandbyBufferConsumptionPerDay())
                    .SetVariable("BufferVolumeText.A", volumeString)

                    If Not Me.RunSettings.EstimatedBufferBVolume Is Nothing Then
                        volumeString = String.Empty
                        If Int32.TryParse(Me.RunSettings.EstimatedBufferBVolume, volume) Then
                            If volume > 0 Then
                                volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                                ' A buffer named "Not in use" but with a positive estimate is
                                ' renamed after its letter, so the volume has a name. When an
                                ' estimate is Nothing, the volume variable for that buffer is not
                                ' set at all.
                                If .Item("BufferName.B").Value.Equals("Not in use") Then
                                    .SetVariable("BufferName.B", "Buffer B")
                                End If
                            End If
                        End If
                        .SetVariable("BufferVolumeText.B", volumeString)
                    End If

                    If Not Me.RunSettings.EstimatedBufferCVolume Is Nothing Then
                        volumeString = String.Empty
                        If Int32.TryParse(Me.RunSettings.EstimatedBufferCVolume, volume) Then
                            If volume > 0 Then
                                volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                                If .Item("BufferName.C").Value.Equals("Not in use") Then
                                    .SetVariable("BufferName.C", "Buffer C")
                                End If
                            End If
                        End If
                        .SetVariable("BufferVolumeText.C", volumeString)
                    End If


                    If Not Me.RunSettings.EstimatedBufferDVolume Is Nothing Then
                        volumeString = String.Empty
                        If Int32.TryParse(Me.RunSettings.EstimatedBufferDVolume, volume) Then
                            If volume > 0 Then
                                volumeString = volumeString & StringTable.GetString(OneParameterStringResourceId.StandbyBufferConsumptionRunEstimationPrinting, volume)
                                If .Item("BufferName.D").Value.Equals("Not in use") Then
                                    .SetVariable("BufferName.D", "Buffer D")
                                End If
                            End If
                        End If
                        .SetVariable("BufferVolumeText.D", volumeString)
                    End If
                Else
                    .SetVariable("EstimatedRunTime", "N/A")
                    .SetVariable("BufferVolumeText.A", "N/A")
                    .SetVariable("BufferVolumeText.B", "N/A")
                    .SetVariable("BufferVolumeText.C", "N/A")
                    .SetVariable("BufferVolumeText.D", "N/A")
                End If

                DefineTemplateAssociatedPrintVariables(e)
            End With

        Else
            ' Report Other function events to the wizard instance
            Me._ownedByWizard.DefinePrintSectionData(e, Me)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns an HTML string, or a short error paragraph when the definition has no node of that
    ''' name. The node's first child is loaded as the XSLT stylesheet.
    ''' </summary>
    Public Function TransformXMLtoHTML(ByVal xmlSourceDocument As XmlDocument, _
                                       Optional ByVal xslSectionInWizardDefinition As String = "printTemplate" _
                                       ) As String
        'Show the associated xlst template as Html in the wizard template area
        Dim transformXslt As XslCompiledTransform = New XslCompiledTransform()
        Dim sOutput As New System.IO.StringWriter
        Dim ConvertEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")

        Dim xmlTemplateNode As XmlNode = Me._wizardDefinition.GetCustomXmlData.SelectSingleNode(xslSectionInWizardDefinition)
        If Not xmlTemplateNode Is Nothing Then
            'Create an XmlDocument
            Dim xslReader As New System.IO.StringReader(xmlTemplateNode.FirstChild.OuterXml)

            'Execute the transform and output the results to a string. 
            transformXslt.Load(New XPathDocument(xslReader), Nothing, Nothing)
            Dim ms As New System.IO.MemoryStream()

            xmlSourceDocument.CreateNavigator()
            transformXslt.Transform(xmlSourceDocument.CreateNavigator(), Nothing, ms)

            ' The transform output bytes are decoded as ISO-8859-1.
            TransformXMLtoHTML = ConvertEncoding.GetChars(ms.ToArray)
        Else
            TransformXMLtoHTML = "<p>#Error missing XSL section<p><br>"
        End If
    End Function

    Public Sub DefineTemplateOrMethodPrintSectionData( _
            ByVal e As PrepareReportSectionEventArgs, _
            ByVal wizardTemplateOrMethodAsHTML As String)
        'Delegates the definition of the template or method part of the print outs
        'to the wizard developer

        Try
            DefineTemplateAssociatedPrintVariables(e)

            ' Add system preparation data, if any
            If Me._runSettings.SystemPreparation.Enabled AndAlso Me._runSettings.SystemPreparation.IsDefined(Me) Then
                ' Settings are loaded from the bag before GetPrintoutHTML is called. The system
                ' preparation HTML is appended after the wizard's own.
                Me._runSettings.SystemPreparation.BagIO(Me, BagIODirection.FromBag)
                wizardTemplateOrMethodAsHTML &= Me._runSettings.SystemPreparation.GetPrintoutHTML
            End If

            If Me._wizardDefinition.TemplateFileType = ApplicationManagement.TemplateFileTypes.Method Then
                e.Variables.SetVariable("PageHeader.Title", Me._wizardDefinition.Name & " method")
            Else
                e.Variables.SetVariable("PageHeader.Title", Me._wizardDefinition.Name & " Wizard template")
            End If

            e.Variables.SetVariable("MethodOrTemplateText", wizardTemplateOrMethodAsHTML)

        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    Public Sub DefineTemplateOrMethodPrintSectionData( _
        ByVal e As PrepareReportSectionEventArgs, _
        ByVal wizardTemplateOrMethodXMLDocument As XmlDocument)

        DefineTemplateOrMethodPrintSectionData(e, TransformXMLtoHTML(wizardTemplateOrMethodXMLDocument, "printTemplate"))

    End Sub

    Public Sub PrintTemplateOrMethod()
        Try
            Dim report As New ReportConfiguration
            DefineTemplatePrintSections(report)
            ControlSoftware.PrintReport(report, Me, False, True)
        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try

    End Sub

    Public Sub DefineTemplateAssociatedPrintVariables(ByVal e As PrepareReportSectionEventArgs)
        'Define print variables associated with the template
        'Name of template
        'Tempate file dirty or not

        e.Variables.SetVariable("PageHeader.FileIsDirty", Me._propertyBags.Dirty.ToString)
        ' Some templates come from Result files, In this case there is no known path to current template
        ' The template name will instead be a text refering to the result file's path and name.
        Dim fileNameAndPath As String
        ' The file name comes from the result file, then from the published procedure, then from
        ' the template file. Published procedures and unsaved templates always print as not dirty.
        If Me._propertyBags.IsMemberOfResultFile Then
            fileNameAndPath = Me._propertyBags.MemberOfResultFileName

        ElseIf Not Me._publishedProcedure Is Nothing Then
            fileNameAndPath = Me._publishedProcedure.PublishedProcedure.FileName
            e.Variables.SetVariable("PageHeader.FileIsDirty", False.ToString)

        Else
            If Me._propertyBags.FileName = "" Then
                fileNameAndPath = ""
                e.Variables.SetVariable("PageHeader.FileIsDirty", False.ToString)
            Else
                fileNameAndPath = Me._propertyBags.FileName
            End If
        End If
        e.Variables.SetVariable("PageHeader.FileName", fileNameAndPath)

    End Sub

#End Region

#Region "Saving and resultversion functions"

    ''' <summary>
    ''' Each save embeds the wizard's HTML rendering of the template under the Properties element,
    ''' so the saved file carries a preview.
    ''' </summary>
    Private Sub _propertyBags_Saving(ByVal sender As Object, ByVal e As Solrato.S200.Control.ApplicationManagement.SavingXmlBagCollectionEventArgs) Handles _propertyBags.Saving
        Try
            Dim htmlTemplate As XmlElement
            Dim propertiesNode As XmlElement

            htmlTemplate = e.Document.CreateElement(TEMPLATEPREVIEWNODE)
            htmlTemplate.InnerText = Me._ownedByWizard.GetTemplateAsHTML(Me)

            propertiesNode = e.RootNode.Item(WizardService.PROPERTIESNODE)
            propertiesNode.AppendChild(htmlTemplate)

        Catch ex As System.Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

#End Region

End Class
