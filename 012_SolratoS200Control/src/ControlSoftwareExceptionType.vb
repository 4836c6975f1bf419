''' <summary>
'''IDs for language independent exception messages.
''' </summary>
Public Enum ControlSoftwareExceptionType
	''' <summary>
	''' Values follow declaration order from 0, so NotAnAbortableForm is 0 and
	''' InvalidIControlSoftwareStatusItemId is 15; inserting a member shifts every later value.
	''' </summary>
	NotAnAbortableForm
	NotAMessageBox
	InvalidConstructorParameter
	NegativeResultFileReferenceCounter
	ResultFileReferenceCounterNotFound
	ResultFileNullReference
	AbortableFormsStackIsEmpty
	CouldNotLoadExitSoftwareTool
	WorkerProcedureError
       FailedToSetAnalysisTemperature
       FailedToSetRackTemperature
       FailedToLoadScheduleItem
       FailedToSaveScheduleItem
       InvalidScheduleItemInFile
       GxPResultFileOverwriteAttempt
       InvalidIControlSoftwareStatusItemId
   End Enum
