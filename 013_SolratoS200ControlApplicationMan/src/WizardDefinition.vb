' Loads a tool definition from either an XML bag file or an INI-style file, reads its Header keys
' into read-only fields, and then starts the tool it describes. A definition is either an EXE
' tool, whose command line has $(...) variables and brace quoting expanded before a process is
' launched, or a WIZARD tool, whose ObjectId names an assembly and class that are resolved and
' test-instantiated at load time. Wizards run through a WizardService whose mode and state are set
' here before the wizard's own StartWizard is called. Instances also serve as an IComparer that
' orders definitions by SortOrder and then by name.
Option Strict On
Option Explicit On 
Imports System.Xml
Imports System.Globalization
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms
Imports Solrato.Math.ExpressionEvaluator
Imports Solrato.IO
Imports Solrato.ExceptionManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.PublishedProceduresManagement
Imports Microsoft.Win32

''' <summary>
''' The fields are filled only by LoadFileHeader or by the Friend constructors, and are exposed
''' read-only. The class therefore describes a tool; it is not an editor for one.
''' </summary>
Public Class WizardDefinition
	Inherits XmlBagCollection
   Implements IComparer
   Implements IMethodBuilder

#Region "Private Constants"
	'  [Header]
	'  Name=calibrate flow channels
	'  MenuName=Calibrate flow channels
	'  SortOrder=1
	'  Id=calibrate_flow_channels
	'  Desc=This wizard lets you configure SPR flow cells and microfluidics
	'  GroupName=A300
	'  GroupSortOrder=0
	'  Picture=FLOW
	'  ToolType=WIZARD
	'  ObjectId=myCalibrator.dll;myCalibrator.Wizard
	'  ToolType=EXE
	'  CommandLine=BWToolDriver.exe "$(AppSysDir)paramsets\start wizard.blp /isetupdir:$(AppSysDir)paramsets /start /q5"
	'  Picture=WIZARD.ICO
	'  Class=1
	'  AllowPublish=0
	'  AllowOffline=0
	'  CanBeDocked=0
	'
	Private Const _HEADER_SECTION As String = "Header"
	Private Const _NAME_KEY As String = "Name"
	Private Const _MENUNAME_KEY As String = "MenuName"
	Private Const _DESCRIPTION_KEY As String = "Desc"
   Private Const _SORTORDER_KEY As String = "SortOrder"
   ''' <summary>
   ''' Serves as the default for both SortOrder and GroupSortOrder. Entries that give no order
   ''' therefore sort after entries with small explicit values such as 0 or 1.
   ''' </summary>
   Friend Const _SORTORDER_DEFAULT As Integer = 10000
	Private Const _ID_KEY As String = "Id"
	Private Const _TOOLTYPE_KEY As String = "ToolType"
	Private Const _PICTURE_KEY As String = "Picture"
	Private Const _OBJECTID_KEY As String = "ObjectId"
	Private Const _COMMANDLINE_KEY As String = "CommandLine"
   Private Const _WORKDIRECTORY_KEY As String = "WorkDir"
   Private Const _TEMPLATEFILETYPE_KEY As String = "TemplateFileType"
   Private Const _TEMPLATEEXTENSION_KEY As String = "TemplateExtension"
   Private Const _STARTEVALUATIONAFTERRUN_KEY As String = "StartEvaluationSoftwareAfterRun"
	Private Const _WINDOWSTYLE_KEY As String = "WindowStyle"
   Private Const _WINDOWSTYLE_S51_KEY As String = "Size" ' Informally used in S51
	Private Const _WAIT_KEY As String = "Wait"
	Private Const _GROUPNAME_KEY As String = "GroupName"
	Private Const _GROUPNAME_DEFAULT As String = "Unknown"
	Private Const _GROUPSORTORDER_KEY As String = "GroupSortOrder"
	Private Const _SERVICEMODELEVEL_KEY As String = "Class"
	Private Const _ALLOWPUBLISH_KEY As String = "AllowPublish"
   Private Const _ALLOWOFFLINE_KEY As String = "AllowOffline"
   Private Const _ALLOWUNDOCKED_KEY As String = "AllowUndocked" ' In xml false is the default (docked)
	Private Const _GXP_ONLY_KEY As String = "GxPOnly"
	Private Const _IMMUNOGENICITY_ONLY_KEY As String = "ImmunogenicityOnly"
	Private Const _CONTAINSMETHOD_KEY As String = "ContainsMethod"
	Private Const _EVALUATIONMETHODISOPTIONAL_KEY As String = "EvaluationMethodIsOptional"

	Private Const _WIZARDDEFINITION_FILETYPE As String = "WizardDefinition"
	''' <summary>
	''' Evaluated against the document node, so it matches only when the root element is
	''' xmlBagCollection.
	''' </summary>
	Private Const _CUSTOMXMLDATA_XPATH As String = "xmlBagCollection/customXmlData"

	Private Const _VERSION_TEXT As String = "WizardVersion"
#End Region

#Region "Private Member Attributes"
	Private _name As String ' internal name, used in 'As' Instrument/Service/<type>/<name>
	Private _menuName As String ' menu name, appears in method editor in S51, written under [Header], Menuname=
	Private _sortOrder As Integer = _SORTORDER_DEFAULT
	Private _id As String ' unique ID 
	Private _description As String = ""
	Private _groupName As String = _GROUPNAME_DEFAULT
	Private _groupSortOrder As Integer = _SORTORDER_DEFAULT
   Private _toolType As ToolType
   Private _picture As ToolPicture
	''' <summary>
	''' Stored unexpanded. $(...) variables are replaced each time StartEXE runs, so paths and the
	''' window handle are taken at launch time rather than at load time.
	''' </summary>
	Private _commandLine As String
	''' <summary>
	''' Nothing means the child process keeps the default working directory. LoadFileHeader turns an
	''' empty WorkDir value into Nothing.
	''' </summary>
	Private _workDirectory As String = Nothing
   Private _waitUntilReady As Boolean = False
   Private _windowStyle As WindowStyle = WindowStyle.NORMAL
   '
   ' Wizard related
   '
   Private _wizardAssemblyName As String
   ''' <summary>
   ''' After ParseAndVerifyObjectId this is the class name that actually produced an instance. For
   ''' old-notation ids that name may be the whole ObjectId.
   ''' </summary>
   Private _wizardClass As String
	Private _requiredServiceModeLevel As Integer = 0
	Private _allowOffline As Boolean = False
	Private _allowUndocked As Boolean = False
	Private _gxpOnly As Boolean = False
	Private _immunogenicityOnly As Boolean = False
	Private _containsMethod As Boolean = False
   Private _basedOnIniFile As Boolean = False
   ''' <summary>
   ''' Set only on the INI path of the file constructor. The IniFile property refuses access when
   ''' the definition came from XML.
   ''' </summary>
   Private _iniFile As IniFile
	Private _templateFileType As TemplateFileTypes = TemplateFileTypes.None ' S51, "none" by default

   Private _startEvaluationSoftwareAfterRun As Boolean = False

	''' <summary>
	''' Read from the WizardVersion key; it is 1 when the key is absent.
	''' </summary>
	Private _currentVersion As Integer
#End Region

#Region "Public Properties"
   Public ReadOnly Property Name() As String Implements IMethodBuilder.Name
     Get
       Return _name
     End Get
   End Property

   Public ReadOnly Property MenuName() As String
     Get
       Return _menuName
     End Get
   End Property

   Public ReadOnly Property Id() As String
     Get
       Return _id
     End Get
   End Property

   Public ReadOnly Property Description() As String
     Get
       Return _description
     End Get
   End Property

   Public ReadOnly Property GroupName() As String
     Get
       Return _groupName
     End Get
   End Property

   Friend ReadOnly Property SortOrder() As Integer
     Get
       Return _sortOrder
     End Get
   End Property

   Friend ReadOnly Property GroupSortOrder() As Integer
     Get
       Return _groupSortOrder
     End Get
   End Property

   Public ReadOnly Property ToolType() As ToolType
     Get
       Return _toolType
     End Get
   End Property

   Public ReadOnly Property PictureId() As ToolPicture
     Get
       Return _picture
     End Get
   End Property

   Public ReadOnly Property RequiredServiceModeLevel() As Integer
     Get
       Return _requiredServiceModeLevel
     End Get
   End Property


   Public ReadOnly Property AllowOffline() As Boolean
     Get
       Return _allowOffline
     End Get
   End Property

   Public ReadOnly Property AllowUndocked() As Boolean
     Get
       Return _allowUndocked
     End Get
   End Property

   Public ReadOnly Property GxPOnly() As Boolean
     Get
       Return _gxpOnly
     End Get
   End Property

   Public ReadOnly Property ImmunogenicityOnly() As Boolean
     Get
       Return _immunogenicityOnly
     End Get
   End Property

   Public ReadOnly Property IsIniFile() As Boolean
     Get
       Return _basedOnIniFile
     End Get
   End Property

   Public ReadOnly Property IniFile() As IniFile
     Get
       ' Guards against returning Nothing for XML-based definitions. Callers should test IsIniFile
       ' before reading this property.
       If Not _basedOnIniFile Then
         Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotBasedOnAnIniFile)
       End If
       Return _iniFile
     End Get
   End Property

   ''' <summary>
   '''   Type of template file. The template file defines the "default" 
   '''   state of wizard pages for the user.  Under certain circumstances,
   '''   the template file is copied to the procedure folder under the same
   '''   name used in the calling wizard.
   ''' </summary>
   Public ReadOnly Property TemplateFileType() As TemplateFileTypes
     Get
       Return _templateFileType
     End Get
   End Property

   Public ReadOnly Property ContainsMethod() As Boolean
     Get
       Return _containsMethod
     End Get
   End Property

   Public ReadOnly Property StartEvaluationSoftwareAfterRun() As Boolean
     Get
       Return _startEvaluationSoftwareAfterRun
     End Get
   End Property

   Public ReadOnly Property CurrentVersion() As Integer
     Get
       Return _currentVersion
     End Get
   End Property
#End Region

#Region "Constructors"
	''' <summary>
	''' 	Base constructor.
	''' </summary>
	Public Sub New(ByVal fileName As String)
     'just want to use default constructor
     MyBase.New()

     '---Start by checking if the file exists
     If Not File.Exists(fileName) Then
       ' The file's existence is checked first, so a missing path gets its own exception type
       ' instead of falling into the XML or INI load errors below.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.WizardDefinitionDoesNotExist, fileName)
     End If

     ' check if ini file ie., .ut|.st|.mt files
     Dim treatAsIniFile As Boolean = False
     Try
       ' Detection order: the content test of IniFile.IsIniFile comes first, then the .UT/.ST/.MT
       ' extension test, which is case-insensitive and ignores surrounding blanks. Only a file
       ' that passes neither test is loaded as XML.
       If IniFile.IsIniFile(fileName) Then
         treatAsIniFile = True
       Else
         Dim validateString As String = fileName.ToUpper().Trim()
         If validateString.EndsWith(".UT") OrElse validateString.EndsWith(".ST") OrElse validateString.EndsWith(".MT") Then
           treatAsIniFile = True
         Else
           ' New XML version of .ut|.st|.mt file
           Load(fileName)

           ' The XML header bag is looked up by the same section name that the INI path passes to
           ' SimpleIniBag. LoadFileHeader sees both formats through ISimpleBagReader.
           Dim header As XmlBag = Me(_HEADER_SECTION)

           LoadFileHeader(header)
         End If
       End If
     Catch ex As SolratoException
       ' A SolratoException while reading XML is reported as an XML failure. Any other exception
       ' is taken to mean the file is not XML, and it is reread as INI below.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadXMLWizardDefinition, New String() {fileName}, ex)
     Catch ex As Exception
       ' ignore other exceptions and assume it is an INI file
       treatAsIniFile = True
     End Try

     Try
       If treatAsIniFile Then
         _iniFile = New IniFile(fileName, False)
         _basedOnIniFile = True
         ' FileName is set by hand on this path because the XML Load call above, which would
         ' otherwise set it, never ran.
         Me.FileName = fileName

         Dim header As SimpleIniBag = New SimpleIniBag(_iniFile, _HEADER_SECTION)
         LoadFileHeader(header)
       End If
     Catch ex As Exception
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadINIWizardDefinition, New String() {fileName}, ex)
     End Try

     ' INI files carry no FileType, so one is assigned here; only XML files are really checked by
     ' the comparison below. That comparison ignores case.
     If treatAsIniFile Then FileType = _WIZARDDEFINITION_FILETYPE
     If String.Compare(FileType, _WIZARDDEFINITION_FILETYPE, True) <> 0 Then
       'This is not a Wizard Definition.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardDefinition, fileName)
     End If

     'Check if all needed information is existing.
     If _name = "" OrElse _id = "" Then
       ' Both Name and Id must be non-empty. MenuName falls back to Name, but nothing replaces a
       ' missing Id.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidWizardDefinition, fileName)
     End If
	End Sub

   ''' <summary>
	''' 	Just makes a empty WizardDefinition object
	''' </summary>
	Friend Sub New()
		' Leaves every field at its initializer value and loads no file. SaveDefinitionTemplate
		' fills the fields afterwards by hand.
		MyBase.New()

	End Sub


   ''' <summary>
   ''' Just making a new ToolDefinition, so _id and _object will be set  
   '''  this does not make the whole WizardDefinition
   ''' </summary>
   Friend Sub New(ByVal id As String, ByVal objectId As String)
     MyBase.New()

     ' Only the tool type, id and wizard assembly/class are set. Name stays Nothing, so this
     ' object is not valid for anything that needs a name.
     _toolType = S200.Control.ApplicationManagement.ToolType.WIZARD
     '
     ' The new wizard framework
     '
     _id = id
     ' Resolves the assembly path and test-instantiates the class. A bad objectId makes the
     ' constructor throw.
     ParseAndVerifyObjectId(objectId)
   End Sub

#End Region

#Region "Public Methods"
   ''' <summary>
   ''' Sets the template file type from the template file type of a wizard service.
   ''' </summary>
   Friend Sub TemporarySetWizardFileType(ByVal wt As WizardService.TemplateFileTypes)
     ' Maps the WizardService enum onto this class's enum by matching member names. Any value
     ' outside the three listed leaves _templateFileType unchanged.
     Select Case wt
         Case WizardService.TemplateFileTypes.None
           _templateFileType = TemplateFileTypes.None
         Case WizardService.TemplateFileTypes.Method
           _templateFileType = TemplateFileTypes.Method
         Case WizardService.TemplateFileTypes.WizardTemplate
           _templateFileType = TemplateFileTypes.WizardTemplate
     End Select
   End Sub

#End Region

#Region "Internal Methods"
   ''' <summary>
   ''' 	Start an executable file.
   ''' </summary>
   Friend Sub StartEXE()
     'Prepare the system for a execution
     Dim commandLine As String = _commandLine

     '---Check if this is a EXE or WizardToolType.
     If _toolType <> S200.Control.ApplicationManagement.ToolType.EXE Then
       ' Only EXE tools carry a command line; WIZARD tools are started through StartWizard
       ' instead.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAnExecutableToolType)
     End If

     'Run the EXE file.
     Try
       'Replace the variables in the command line.
       commandLine = InsertCommandLineVariables(_commandLine)

       'Extract the program name and path from the rest of the command line
       Dim stringParser As StringParser = New StringParser(commandLine, NumberFormatInfo.InvariantInfo)
       Dim exeFile As String = Nothing
       Dim exeFileArguments As String = Nothing

       stringParser.WindToNonWhiteSpaceChar()
       ' A leading quoted string becomes the program path with the quotes removed. This lets paths
       ' with spaces work; brace quoting in the definition has already become a double quote here.
       If Not stringParser.TryGetQuotedString(exeFile) Then
         'If program name is not in quotes try split on first white space character
         'after the start of a command string
         stringParser.WindToNonWhiteSpaceChar()
         commandLine = stringParser.GetRestOfString()
         ' Without quotes, the first space or tab ends the program name. For example, "notepad.exe
         ' a.txt" gives exeFile "notepad.exe" and arguments "a.txt".
         Dim index As Integer = commandLine.IndexOfAny(New Char() {" "c, ControlChars.Tab})

         If index >= 0 Then
           'Found exe file and arguments separated by a White Space.
           exeFile = commandLine.Substring(0, index)
           exeFileArguments = commandLine.Substring(index + 1)
         Else
           'Only the file, no arguments exists.
           exeFile = commandLine
           exeFileArguments = ""
         End If
       Else
         stringParser.WindToNonWhiteSpaceChar()
         exeFileArguments = stringParser.GetRestOfString()
       End If

       'Start it.
       Dim process As System.Diagnostics.Process = New System.Diagnostics.Process()
       With process.StartInfo
         .ErrorDialog = True
         .ErrorDialogParentHandle = ControlSoftware.MainForm.Handle
         ' Shell execution lets the program be found the way Windows Explorer would find it. It is
         ' also required for ErrorDialog to show a Windows error dialog parented to the main form
         ' when the start fails.
         .UseShellExecute = True
         ' The working directory is only changed if it is specified in the definition file.
         If _workDirectory IsNot Nothing AndAlso _workDirectory <> "" Then
           .WorkingDirectory = InsertCommandLineVariables(_workDirectory)
         End If
         .FileName = exeFile
         .Arguments = exeFileArguments
         ' The WindowStyle value is converted to ProcessWindowStyle through its underlying number,
         ' not by name.
         .WindowStyle = CType(_windowStyle, ProcessWindowStyle)
       End With
       process.Start()

       If _waitUntilReady Then
         ' The wait is done in one-second slices so that an abort of the control software ends the
         ' wait without waiting for the child to exit.
         Do
           If process.WaitForExit(1000) Then
             Exit Do
           End If
           If ControlSoftware.IsAborting Then
             Exit Do
           End If
         Loop
       End If

       ' Close releases this Process object's resources. It does not end the child process, so a
       ' tool that is not waited for keeps running.
       process.Close()
     Catch ex As Exception
       ' The message gets the command line as far as it was parsed. This may already be expanded,
       ' or shortened to the part after leading whitespace.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToStartExecutable, New String() {FileName, commandLine}, ex)
     End Try

   End Sub

   ''' <summary>
   ''' 	Create an instance of the wizard.
   ''' </summary>
   Public Function CreateWizardInstance() As IWizard
     '---Check if this is a wizard or ToolType.Wizard.
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If

     'Load the Wizard.
     Dim assembly As Assembly = Assembly.LoadFrom(_wizardAssemblyName)

     If assembly Is Nothing Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadAssembly, _wizardAssemblyName)
     End If

     Try
       ' Each call creates a new wizard object. A class that does not implement IWizard makes
       ' CType throw, and that exception is wrapped below.
       Dim iwizard As IWizard = CType(assembly.CreateInstance(_wizardClass), IWizard)

       If iwizard Is Nothing Then
         ' A null instance raises this exception inside the Try, so the Catch below passes it on
         ' as the inner exception of FailedToLoadWizard.
         Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToCreateWizardObject)
       End If

       Return iwizard
     Catch ex As Exception
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadWizard, New String() {_wizardAssemblyName, _wizardClass}, ex)
     End Try
   End Function

   Friend Sub StartWizard(ByVal mode As WizardMode, _
                          ByVal wizardService As WizardService)
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If

     Try
       ' Mode and state must be set before the call, because the wizard receives this service and
       ' reads them during its own StartWizard.
       wizardService.WizardMode = mode
       wizardService.WizardState = WizardService.WizardStates.InStartWizard
       wizardService.Wizard.StartWizard(mode, Me, wizardService)
       Return
     Catch exception As ApplicationManagementException
     Catch exception As Exception
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadWizard, New String() {_wizardAssemblyName, _wizardClass}, exception)
     Finally
       ' If the wizard neither threw nor moved the service out of InStartWizard, the state would
       ' stay stuck here. Any start that leaves the state unchanged, including one that threw, is
       ' recorded as closed early.
       If wizardService.WizardState = WizardService.WizardStates.InStartWizard Then
         wizardService.WizardCloseReason = WizardCloseReason.ClosedEarly
         wizardService.WizardState = WizardService.WizardStates.Closed
       End If
     End Try

   End Sub

   Public Function StartTool() As WizardService
     Select Case Me.ToolType
       ' EXE tools have no service to return, so callers of this overload get Nothing for them.
       Case ApplicationManagement.ToolType.EXE
         StartEXE()
         StartTool = Nothing
       Case ApplicationManagement.ToolType.WIZARD
         Dim wizardService As WizardService = New WizardService(Me)
         StartWizard(WizardMode.Run, wizardService)
         StartTool = wizardService
       ' LoadFileHeader already rejects UNDEFINED, so this branch only matters for objects built
       ' by the Friend constructors.
       Case ApplicationManagement.ToolType.UNDEFINED
         Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidToolType)
     End Select
   End Function

   Public Sub StartTool(ByVal wizardService As WizardService)
     ' Reference comparison: the service must have been built for this exact instance, not for an
     ' equal definition loaded from the same file.
     If wizardService.WizardDefinition IsNot Me Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.IncompatibleWizardServiceWrongWizardDefinitionIsUsed)
     End If
     Select Case Me.ToolType
       Case ApplicationManagement.ToolType.EXE
         StartEXE()
       Case ApplicationManagement.ToolType.WIZARD
         StartWizard(WizardMode.Run, wizardService)
       Case ApplicationManagement.ToolType.UNDEFINED
         Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidToolType)
     End Select
   End Sub

   Public Sub StartWizard(ByVal mode As WizardMode, ByVal templateFileName As String)
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If

     ' The service is given the template file to start from; the Run variants use a service with
     ' no template.
     StartWizard(mode, New WizardService(Me, templateFileName))
   End Sub

   Public Sub StartWizard(ByVal mode As WizardMode, ByVal xmlBags As XmlBagCollection)
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If

     StartWizard(mode, New WizardService(Me, xmlBags))
   End Sub

   Public Sub StartWizard(ByVal mode As WizardMode, ByVal xmlBags As XmlBagCollection, _
                ByVal runPublishedProcedure As RunProcedureItem)
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If
     ' The RunPublished mode and a published procedure are required together; either one without
     ' the other is rejected before any service is built.
     If mode <> S200.Control.ApplicationManagement.WizardMode.RunPublished Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.RunPublishedModeRequired)
     End If
     If runPublishedProcedure Is Nothing Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.ProcedureRequiredForRunPublished)
     End If
     Dim wizardService As New WizardService(Me, xmlBags)
     ' The procedure is attached before StartWizard, so the wizard can already see it while
     ' starting.
     wizardService.SetPublishedProcedure(runPublishedProcedure)
     StartWizard(mode, wizardService)
   End Sub

   Public Function StartWizard(ByVal mode As WizardMode) As WizardService
     If _toolType <> S200.Control.ApplicationManagement.ToolType.WIZARD Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.NotAWizardToolType)
     End If

     Dim wizardService As WizardService = New WizardService(Me)
     StartWizard(mode, wizardService)
     Return wizardService
   End Function

   ''' <summary>
   ''' Returns the custom xml data node of the definition file. If no such node exists, nothing is returned (null)
   ''' </summary>
   ''' <returns>null or the custom xml data node </returns>
   ''' <remarks></remarks>
   Public Function GetCustomXmlData() As XmlNode
     Dim xmlDocument As XmlDocument = New XmlDocument()
     ' With no resolver, external DTDs and entities named by the file are not fetched while it
     ' loads.
     xmlDocument.XmlResolver = Nothing
     ' The file is read again on every call instead of reusing the loaded bags. For an INI-based
     ' definition XmlDocument.Load fails because the file is not XML.
     xmlDocument.Load(FileName)
     Return xmlDocument.SelectSingleNode(_CUSTOMXMLDATA_XPATH)
   End Function

#End Region

#Region "Private Methods"
	''' <summary>
	''' 	Load in the header information.
	''' </summary>
	Private Sub LoadFileHeader(ByVal header As ISimpleBagReader)
		Try
			_name = header.GetString(_NAME_KEY, "")
			' MenuName must be read after Name because it falls back to the Name value.
			_menuName = header.GetString(_MENUNAME_KEY, _name)
			_sortOrder = header.GetInteger(_SORTORDER_KEY, _SORTORDER_DEFAULT)
			_id = header.GetString(_ID_KEY, "")
			_description = header.GetString(_DESCRIPTION_KEY, "")

			If _description <> "" Then
       ' replace all "escaped" characters for presentation in Wizard pages, i.e., because of use in operator messages
				_description = _description.Replace("\\", Chr(0)) ' substitute '\\' first
				' The text compare method makes "\N" a line break as well.
				_description = Replace(_description, "\n", ControlChars.Lf, 1, -1, CompareMethod.Text)
				_description = _description.Replace(Chr(0), "\")
			End If

      _groupName = header.GetString(_GROUPNAME_KEY, _GROUPNAME_DEFAULT)
      _groupSortOrder = header.GetInteger(_GROUPSORTORDER_KEY, _SORTORDER_DEFAULT)

      Dim headerValue As String = header.GetString(_PICTURE_KEY, ToolPicture.WIZARD.ToString())
      ' Enum.IsDefined with a string needs an exact, case-sensitive member name, so the value is
      ' uppercased first. For example, "wizard" becomes "WIZARD". A numeric string such as "1" is
      ' not a name and fails the test.
      headerValue = headerValue.ToUpper() 'Need to do this.
      If [Enum].IsDefined(GetType(ToolPicture), headerValue) Then
        _picture = CType([Enum].Parse(GetType(ToolPicture), headerValue), ToolPicture)
      Else
        ' An unknown picture is not an error; it is shown with the BOMB picture so the entry stays
        ' visible.
        _picture = ToolPicture.BOMB
      End If

      ' A missing ToolType means WIZARD. An unknown one is an error, unlike Picture.
      headerValue = header.GetString(_TOOLTYPE_KEY, S200.Control.ApplicationManagement.ToolType.WIZARD.ToString())
      headerValue = headerValue.ToUpper() 'Need to do this.
      If [Enum].IsDefined(GetType(ToolType), headerValue) Then
        _toolType = CType([Enum].Parse(GetType(ToolType), headerValue), ToolType)
      Else
        Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidToolType)
      End If

      If _toolType = ApplicationManagement.ToolType.UNDEFINED Then
				Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidToolType)
      End If

      If _toolType = S200.Control.ApplicationManagement.ToolType.WIZARD Then
				Dim objectId As String = header.GetString(_OBJECTID_KEY, "")
				' Loading a WIZARD definition therefore loads its assembly and creates a test
				' instance right away; a missing DLL or class fails the whole load.
				ParseAndVerifyObjectId(objectId)
      Else
        _commandLine = header.GetString(_COMMANDLINE_KEY, "")
        If _commandLine = "" Then
          Throw New ApplicationManagementException(ApplicationManagementExceptionType.MissingCommandLineDefinition, FileName, _COMMANDLINE_KEY)
        End If

				Try
					' The expanded result is thrown away. The call only proves at load time that
					' the command line can be expanded, so failures show up before the user starts
					' the tool.
					InsertCommandLineVariables(_commandLine)
				Catch ex As Exception
					Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToProcessCommandLineDefinition, FileName, _commandLine)
				End Try

        _workDirectory = header.GetString(_WORKDIRECTORY_KEY, "")
        If _workDirectory = "" Then
          _workDirectory = Nothing
        End If
        _waitUntilReady = header.GetBoolean(_WAIT_KEY, False)

        ' The S51 key Size is read first and used as the fallback for WindowStyle. A file giving
        ' only Size uses it; if both are present, WindowStyle wins.
        headerValue = header.GetString(_WINDOWSTYLE_S51_KEY, WindowStyle.NORMAL.ToString())
        headerValue = header.GetString(_WINDOWSTYLE_KEY, headerValue)
        headerValue = headerValue.ToUpper() 'Need to do this.
        If [Enum].IsDefined(GetType(WindowStyle), headerValue) Then
          _windowStyle = CType([Enum].Parse(GetType(WindowStyle), headerValue), WindowStyle)
        Else
          Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidWindowStyle)
        End If
      End If

       ' TemplateExtension, AllowPublish and EvaluationMethodIsOptional are members of the base
       ' class. Their defaults come from whatever the base class holds at this point.
       TemplateExtension = header.GetString(_TEMPLATEEXTENSION_KEY, "blw")
       _startEvaluationSoftwareAfterRun = header.GetBoolean(_STARTEVALUATIONAFTERRUN_KEY, False)


       _requiredServiceModeLevel = header.GetInteger(_SERVICEMODELEVEL_KEY, 0)
      ' Each flag defaults to its current field value, so an absent key keeps the initializer
      ' default, which is False for the fields declared in this class.
      AllowPublish = header.GetBoolean(_ALLOWPUBLISH_KEY, AllowPublish)
      _allowOffline = header.GetBoolean(_ALLOWOFFLINE_KEY, _allowOffline)
      _allowUndocked = header.GetBoolean(_ALLOWUNDOCKED_KEY, _allowUndocked)
      _gxpOnly = header.GetBoolean(_GXP_ONLY_KEY, _gxpOnly)
      _immunogenicityOnly = header.GetBoolean(_IMMUNOGENICITY_ONLY_KEY, _immunogenicityOnly)
      _containsMethod = header.GetBoolean(_CONTAINSMETHOD_KEY, _containsMethod)
      EvaluationMethodIsOptional = header.GetBoolean(_EVALUATIONMETHODISOPTIONAL_KEY, EvaluationMethodIsOptional)

      _currentVersion = header.GetInteger(_VERSION_TEXT, 1)


       headerValue = header.GetString(_TEMPLATEFILETYPE_KEY, "none")
       ' Trimmed and lowercased, so " Method " matches "method". "template" and "wizardtemplate"
       ' are both accepted for WizardTemplate.
       headerValue = headerValue.Trim().ToLower()
       If headerValue.Equals("none") Then
         _templateFileType = TemplateFileTypes.None
       ElseIf headerValue.Equals("method") Then
         _templateFileType = TemplateFileTypes.Method
       ElseIf headerValue.Equals("template") OrElse _
         headerValue.Equals("wizardtemplate") Then
         _templateFileType = TemplateFileTypes.WizardTemplate
       Else
         ' Invalid string in wizarddefinition file
         Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidWizardFileType, headerValue)
       End If

     Catch ex As Exception
       ' Every failure in this method, including the specific ApplicationManagementExceptions
       ' above, reaches the caller as InvalidWizardDefinition with the original as the inner
       ' exception.
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidWizardDefinition, ex)
     End Try
	End Sub

	Private Sub ParseAndVerifyObjectId(ByVal objectId As String)
		Dim endedOnOldNotation As Boolean = False

     'Extract names.
     Dim separatorIndex As Integer = objectId.LastIndexOf(";"c)
     If separatorIndex >= 0 Then
       _wizardAssemblyName = objectId.Substring(0, separatorIndex)
       _wizardClass = objectId.Substring(separatorIndex + 1)
     Else
       ' Old notation without a semicolon splits at the last dot. For example,
       ' "myCalibrator.Wizard" gives assembly "myCalibrator" and class "Wizard". An id with
       ' neither separator makes Substring throw on index -1.
       separatorIndex = objectId.LastIndexOf("."c)
       _wizardAssemblyName = objectId.Substring(0, separatorIndex)
       _wizardClass = objectId.Substring(separatorIndex + 1)
       endedOnOldNotation = True
     End If

     'Check if the assembly exists under the given name.
		Dim assemblyFile As String
		' The name is resolved against the program's startup folder. If the name is already an
		' absolute path, Path.Combine returns it unchanged.
		Dim fullyQualifiedAssemblyFile As String = Path.Combine(Application.StartupPath, _wizardAssemblyName)

		' rules for forming an correct Assembly name
		If File.Exists(fullyQualifiedAssemblyFile) Then
			assemblyFile = fullyQualifiedAssemblyFile
		Else
			' The bare name is tried first and ".dll" is appended only when that file is missing,
			' so "myCalibrator" resolves to "myCalibrator.dll" in the startup folder.
			assemblyFile = fullyQualifiedAssemblyFile & ".dll"
			If Not File.Exists(assemblyFile) Then
				Throw New ApplicationManagementException(ApplicationManagementExceptionType.CannotFindWizardDll, _wizardAssemblyName, assemblyFile)
			End If
		End If

		' From here on the field holds the full resolved path; CreateWizardInstance and
		' GenerateHeaderXML both use that path.
		_wizardAssemblyName = assemblyFile

     'Now check if everything can be done.
     Dim assembly As Assembly = Assembly.LoadFrom(_wizardAssemblyName)

     If assembly Is Nothing Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadAssembly, _wizardAssemblyName)
     End If

     Dim iwizard As IWizard
     Try
       ' The instance made here is used only to verify that the class can be created, and it is
       ' then dropped.
       iwizard = CType(assembly.CreateInstance(_wizardClass), IWizard)
     Catch ex As Exception
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadWizard, _wizardAssemblyName, _wizardClass)
     End Try

		If iwizard Is Nothing AndAlso endedOnOldNotation Then
			' For old notation the class may have been meant as the full dotted name, so
			' "myCalibrator.Wizard" is tried as the type name when "Wizard" alone gave nothing.
			_wizardClass = objectId ' try old notation
			Try
				iwizard = CType(assembly.CreateInstance(_wizardClass), IWizard)
			Catch ex As Exception
				Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadWizard, _wizardAssemblyName, _wizardClass)
			End Try
		End If

     If iwizard Is Nothing Then
       Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToCreateWizardObject, _wizardAssemblyName, _wizardClass)
     End If
   End Sub


   Private Function MakeSurePathEndsWithSlash(ByVal pathName As String) As String
     ' For example, "C:\App" becomes "C:\App\" and "C:\App\" is unchanged. This lets
     ' $(AppDir)file.exe join without a separator in the definition.
     If Not pathName.EndsWith(Path.DirectorySeparatorChar) Then
       pathName += Path.DirectorySeparatorChar
     End If
     Return pathName
   End Function

   ''' <summary>
   ''' 	Replace the command line variables with their values.
   ''' </summary>
   ''' <remarks>
   '''   Allow defined commandline variables in the form $(<NAME>)
   '''   <list>
   '''     <item><term>$(AppDir)</term><description>Path to application folder</description></item>
   '''     <item><term>$(AppDataDir)</term><description>Path to application data folder</description></item>
   '''     <item><term>$(AppSysDir)</term><description>Path to sysfiles folder</description></item>
   '''     <item><term>$(OptDir)</term><description>Path to options folder</description></item>
   '''     <item><term>$(hWnd)</term><description>Handle to window, integer value as string</description></item>
   '''     <item><term>$(ServiceLevel)</term><description>Service mode level, integer value as string</description></item>
   ''' 	  <item><term>$(ComPort)</term><description>Name of the serial port, i.e, "COM1:" </description></item>
   '''   </list>
   ''' </remarks>
   Private Function InsertCommandLineVariables(ByVal commandLine As String) As String
     ' Just reserve char(0) to mean "$" 
     commandLine = commandLine.Replace("$$", Chr(0))

     If commandLine <> "" Then
       ' The text compare method makes variable names case-insensitive, so $(appdir) also matches.
       commandLine = Replace(commandLine, "$(AppDir)", MakeSurePathEndsWithSlash(Application.StartupPath), 1, -1, CompareMethod.Text)
       commandLine = Replace(commandLine, "$(AppDataDir)", MakeSurePathEndsWithSlash(InstrumentManager.Instance().PathToApplicationData), 1, -1, CompareMethod.Text)
       commandLine = Replace(commandLine, "$(AppSysDir)", MakeSurePathEndsWithSlash(InstrumentManager.Instance().PathToSystem), 1, -1, CompareMethod.Text)
       commandLine = Replace(commandLine, "$(OptDir)", MakeSurePathEndsWithSlash(InstrumentManager.Instance().PathToIFCOptions), 1, -1, CompareMethod.Text)
       commandLine = Replace(commandLine, "$(hWnd)", ControlSoftware.MainForm.Handle.ToString(), 1, -1, CompareMethod.Text)
       commandLine = Replace(commandLine, "$(ServiceLevel)", ControlSoftware.ServiceModeLevel.ToString(), 1, -1, CompareMethod.Text)
       Dim comPort As Integer = InstrumentManager.Instance().comPort
       ' A port number of 0 from the instrument manager means unknown. The registry value is used
       ' instead, and any failure, including a missing key, gives port 1.
       If comPort = 0 Then
         Try
           Dim key As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Solrato")
           comPort = CType(key.GetValue("ComPort", 1), Integer)
           key.Close()
         Catch ex As Exception
           comPort = 1
         End Try
       End If
       ' For example, port 3 is written as "COM3:".
       commandLine = Replace(commandLine, "$(ComPort)", String.Format("COM{0}:", comPort), 1, -1, CompareMethod.Text)
     End If

     ' Convert double characters of $ and { into single characters
     commandLine = commandLine.Replace(Chr(0), "$"c) ' Restore $$ back to $
     ' Chr(0) is free again after the $ restore and is reused to protect doubled braces. Braces
     ' act as quote marks, so {C:\My Dir\x.exe} /a becomes "C:\My Dir\x.exe" /a and {{ gives a
     ' literal {.
     commandLine = commandLine.Replace("{{", Chr(0))
     commandLine = commandLine.Replace("{", Chr(34)) ' Replace single { with "
     commandLine = commandLine.Replace(Chr(0), "{"c) ' Restore {{ into {
     commandLine = commandLine.Replace("}}", Chr(0))
     commandLine = commandLine.Replace("}", Chr(34)) ' Replace single } with "
     commandLine = commandLine.Replace(Chr(0), "}"c) ' Restore }} into }

     Return commandLine
   End Function

   Private Sub GenerateHeaderXML()
     ' Writes only the keys needed to reload a wizard definition. MenuName, ToolType and the
     ' command-line keys are left out, so a reload uses their defaults, including ToolType WIZARD.
     Dim header As XmlBag = GetOrCreateXmlBag(_HEADER_SECTION)
     ' The bag is made writable before the values below are set.
     header.ReadOnly = False

     header.SetString(_NAME_KEY, _name)
     header.SetInteger(_SORTORDER_KEY, _sortOrder)
     header.SetString(_DESCRIPTION_KEY, _description)
     header.SetString(_ID_KEY, _id)

     ' Always written in the semicolon form, so a reload never falls back to the old dot notation.
     header.SetString(_OBJECTID_KEY, String.Format("{0};{1}", _wizardAssemblyName, _wizardClass))
     header.SetString(_GROUPNAME_KEY, _groupName)
     header.SetInteger(_GROUPSORTORDER_KEY, _groupSortOrder)
     header.SetInteger(_SERVICEMODELEVEL_KEY, _requiredServiceModeLevel)
     header.SetBoolean(_ALLOWOFFLINE_KEY, _allowOffline)
     header.SetBoolean(_ALLOWUNDOCKED_KEY, _allowUndocked)
   End Sub

#End Region

#Region "Public Shared Methods"

   Public Shared Sub SaveDefinitionTemplate(ByVal fileName As String, ByVal name As String, _
                                         ByVal id As String, ByVal desctiption As String)
     ' The parameterless constructor loads nothing, so the fields can be set directly before the
     ' header is generated.
     Dim xmlContent As WizardDefinition = New WizardDefinition()
     xmlContent._name = name
     xmlContent._id = id
     xmlContent._description = desctiption
     xmlContent.FileType = _WIZARDDEFINITION_FILETYPE
     ' These are placeholder names. Loading the saved file fails in ParseAndVerifyObjectId unless
     ' such an assembly exists in the startup folder.
     xmlContent._wizardAssemblyName = "WizardAssembly.dll"
     xmlContent._wizardClass = "wizardClassName"

     ' Update the Header information
     xmlContent.GenerateHeaderXML()
     xmlContent.Save(fileName)
   End Sub

#End Region

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
     Dim file1 As WizardDefinition = CType(x, WizardDefinition)
     Dim file2 As WizardDefinition = CType(y, WizardDefinition)

     ' Orders by SortOrder ascending, then by name ignoring case. For example, 1 sorts before
     ' 10000, and with equal orders "Alpha" sorts before "beta".
     If file1._sortOrder = file2._sortOrder Then
       Return String.Compare(file1._name, file2._name, True)
     End If
     Return file1._sortOrder - file2._sortOrder
	End Function
End Class
