Public Enum StatusMessageItemId
	''' <summary>
	''' VBCPNotResponding is zero and values follow declaration order; for example,
	''' WaitForTemperature is 24. Inserting a member shifts every later id.
	''' </summary>
	VBCPNotResponding
	AbortStopAnalysis  ' Cancel a sample injection or go back to docking.
	AbortFinishingChip ' Wait until current analysis and sample picking is done.
	AbortAnalysisPhase ' Wait until current phase in cycle is completed (ca 5 - 15 sec) and start wash (ca 2 minutes).
	AbortWashPhase     ' Waits until current phase in wash is completed (ca 2 minutes).
	AbortRecovery      ' Undocks the chip.
	WaitingForAbort
	CloseDialogFailed
	NotPossibleToAbort
	AbortCompleted
	AbortFailed
	InstrumentBusy
	MethodOrTemplateInUse
	Connecting
	ConnectionFailed
	Reconnecting
	LoadingInstrument
	LoadingConfiguration
	RestartingInstrument
	ConnectingVBCP
	Waiting
	ConnectionLost
	PrepareSetTemperature
	SetTemperature
	WaitForTemperature
	Washing
	Activating
	Deactivating
	PreconditioningIonX
	Docking
	Undocking
	ChangingStreptavidinChip
	InjectingNaOH
	InjectingRegenerationSample
	InjectingSDS
    InjectingPrePrime
	InjectingGlycine
    Desorbing
    DesorbingAfterAnalysis
    InjectingAdditive
    InjectingExtraWash
    CheckingPressureLevel
    Prepriming
	RunStandby
	AnalysisAborted
	InjectingSample
	InsertingRack
	EjectingRack
	RackNotInserted
	RackTrayIncorrectlyMounted
	StartupError
    DegasserError
    PrimingWaterSystem
    WashingWaterSystem
    FillingSystem
    Prepriming4SamplePrep
    InjectingMultiDirect4SamplePrep
    PrePrime4SamplePrep
End Enum
