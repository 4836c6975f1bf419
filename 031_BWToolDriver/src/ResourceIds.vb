Option Explicit On
Option Strict On

Imports System.Diagnostics.CodeAnalysis

#Region "Resources"


''' <summary>
''' Values follow declaration order from zero, SwitchOffInstrumentPrompt = 0 up to
''' CountdownPause = 11. Add new members at the end, because inserting one renumbers every
''' member after it for anything that stores or compares the number.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum StringResourceId
	'''<summary> Switch off power from instrument, otherwise the run will not be saved. </summary>
	SwitchOffInstrumentPrompt
	'''<summary> Has timeout </summary>
	ShuttingDownCountdownTimeout
	'''<summary> Wait for online has timeout </summary>
	WaitForOnline
	'''<summary> Power is off </summary>
	PowerIsOff
	'''<summary> Wait for instrument power off has finished </summary>
	PowerIsOn
	'''<summary> Button text </summary>
	StartButton
	'''<summary> Button text </summary>
	NextButton
	'''<summary> Button text </summary>
	EndButton
	'''<summary> Preparing... </summary>
	Preparing
	'''<summary> Text when no sequence is available </summary>
	UnknownTimeLeft
	'''<summary>  min sec </summary>
	CountdownTimeoutTimeValue
	'''<summary> Countdown pause </summary>
	CountdownPause
End Enum

''' <summary>
''' Each text here takes exactly one argument in its %1% placeholder.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum OneParameterStringResourceId
	'''<summary> Shutting down: %1%s min remaining </summary>
	ShuttingDownCountdownTime
	'''<summary> Text on credit screen </summary>
	CountdownTimerText
End Enum

''' <summary>
''' Members have no explicit values, so None is 1, not 0. A variable of this type left at its
''' default holds MissingSectionInIniFile, so test for None explicitly rather than relying on
''' the default.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum TwoParameterMessageResourceId
	'''<summary> Parameter 1 is name of section (%1), Parameter 2 is name of ini file (%2) </summary>
	MissingSectionInIniFile
	'''<summary> used when string not defined in .res file</summary>
	None
End Enum

''' <summary>
''' None is the only member and therefore 0, so the default value of this type is None.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum ThreeParameterMessageResourceId
	'''<summary> used when string not yet defined in .res file</summary>
	None
End Enum

''' <summary>
''' The text shows both %1%s and %2%s placeholders, so check how many arguments the lookup
''' supplies before formatting it.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum OneParameterMessageResourceId
	'''<summary> Your method failed to load and can not be run. Contact your system administrator to check the method, this error message has been registered. Method name: %1%s, Error description: %2%s </summary>
	LoadFailureBadDialog
End Enum

''' <summary>
''' Some of these texts contain a %1% placeholder and need an argument when shown, although the
''' enum name does not say so.
''' </summary>
<SuppressMessage( "Microsoft.Naming", "CA1726" )> _
Public Enum MessageResourceId
	'''<summary> Failure restarting your system after method execution. Please contact your system administrator. Error: %1%s </summary>
	InstrumentRestartFailure
	'''<summary> Failure starting up your system before method execution. Please contact your system administrator. Error: %1%s </summary>
	InstrumentStartupFailure
	'''<summary> Use Exit system to close SOLRATO S200 Evaluation. </summary>
	CloseWithoutDownloadPrompt
	'''<summary> Unable to build experiment. Check device settings </summary>
	DownloadExperimentBuildFailure
	'''<summary> A result can not be displayed, there is data in the sensorgram window that has not yet been saved </summary>
	NoResultDialogAllowedWithoutClosingPreviousBLR
	'''<summary> The sequence method could not be found. </summary>
	NextSequenceNotFound
	'''<summary> Run error</summary>
	RunError
	'''<summary> Your method can not be executed successfully. Contact your system administrator to check the method, this error message has been registered. </summary>
	FailedToRunExperiment
	'''<summary> Execution of method %1% was canceled. </summary>
	ExitMethod
End Enum

#End Region

   ''' <summary>
   ''' This is not a Flags enum. Values run 0 to 15 in declaration order and name exactly one error
   ''' each, so never combine them. Texts with %1% expect one detail argument, and
   ''' MethodBuildFailure is that argument alone.
   ''' </summary>
   <SuppressMessage( "Microsoft.Naming", "CA1717" )> _
   Public Enum ToolDriverExceptionType
	'''<summary> Incorrectly formed custom command: %1%s </summary>
	InvalidCustomCommand
	'''<summary> Incorrect file defined in custom command: %1%s </summary>
	InvalidFileTagCommand
	'''<summary> Unknown dialog %1% </summary>
	UnknownDialog
	'''<summary> This method requires a no-result on completion. Unfortunately it is written incorrectly. It calls DoModal(true) and ignores the result. The toolkit calls DoModal(false), making it impossible to process this method. </summary>
	WrongResultsDoModal
	'''<summary> Failed to load tool. The combo box %1% has no data. Check the tool's definition in dialogs.txt </summary>
	FailedToLoadToolMissingComboBoxData
	'''<summary> Failed to load tool. The combo box list %1% is not defined in dialogs.txt. </summary>
	FailedToLoadToolUndefinedComboBoxList
	'''<summary> Failed to load tool. Unknown result report definition file type %1% in results.ini file. </summary>
	FailedToLoadToolUnknownResultReportDefinitionFile
	'''<summary> Failed to load tool. The combo box %1% does not contain its dialog text. Check the tool's definition in dialogs.txt </summary>
	FailedToLoadToolDialogTextMissing
	'''<summary> Failed to load tool. The parameters of option %1% are not clearly defined in the tool's definition, check dialogs.txt </summary>
	FailedToLoadToolOptionDataMissing
	'''<summary> Failed to load tool. The default of option %1% is illegal, check the tool's definition in dialogs.txt </summary>
	FailedToLoadToolIllegalDefaultForOption
	'''<summary> Failed to load tool. The option list %1% is undefined in dialogs.txt. </summary>
	FailedToLoadToolUndefinedOptionList
	'''<summary> Failed to load tool. Number of runs combo box must contain numbers higher than one. </summary>
	FailedToLoadToolNumberOfRunsTooLow
	'''<summary> DoModal not supported by SMExec.execute </summary>
	DoModalIsNotSupported
	'''<summary> %1% </summary>
	MethodBuildFailure
	'''<summary> The result display dialog is missing. Contact your system administrator to make sure the dialog classes are implemented and the BLRMap is correctly defined. </summary>
	ResultDialogNotFound
	'''<summary> Waiting for a reply from the BIArep from a newly started dialog timed out. </summary>
	BIArepTimeout
End Enum
