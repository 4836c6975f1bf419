''' <summary>
''' Asks the shared instrument manager to undock the chip, keeping a flag passed at construction.
''' </summary>
Public Class EjectChipWorker

	Private _emptyFlowSystemBeforeUndock As Boolean

	Public Sub New(ByVal emptyFlowSystemBeforeUndock As Boolean)
		_emptyFlowSystemBeforeUndock = emptyFlowSystemBeforeUndock
	End Sub

	Public Sub EjectChipWorkerProcedure()
		InstrumentManagement.InstrumentManager.Instance.UndockChip()
	End Sub
End Class
