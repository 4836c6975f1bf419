''' <summary>
''' Reasons a manual run can fail. The members have no explicit values, so they count up from 0 in
''' declaration order, and inserting a member shifts the value of every later one.
''' </summary>
Public Enum ManualRunExceptionType
   RackPopupNotInitializedOrUnloaded
   BackSelectedFromNextCycleWizardStep
   MissingDataInWizardDefinition
   FailedToCompileInstrumentSubSequence
   FailedToInitiateCommandSetForInstrumentSubSequence
   FailedToStartSubSequence

   CouldNotFindAFlow
   CouldNotFindDetectionMode

   InsertForCommandTypeNotImplemented
   InvalidNumberOfReportPointParameters
   ReportPointHandlerIsNotAttactedToAResultFile
   InvalidReportPointDefinition
End Enum
