' Records, per flow cell, the settings a cycle ran with plus the measured outcome, and moves that
' record to and from a results property bag named after the flow cell. Instances made from a Cycle
' are writable. Instances made by TryLoadFlowcellResults are read-only, so their setters throw,
' although BagIO can still fill their fields directly. The bound and final responses each carry an
' availability flag that is set on assignment and stored alongside, so a reader can tell a
' measured zero from no measurement.
Imports System

Imports Solrato.S200.Control.ApplicationManagement

Class FlowcellResults

    Private _flowcell As Integer
    Private _cycle As Integer
    Private _chipName As String
    Private _procedure As ImmobilizationProcedure
    Private _methodName As String
    Private _methodIsCustom As Boolean
    Private _ligandSolution As String
    Private _ligandMolecularWeightIsAvailable As Boolean
    Private _ligandMolecularWeight As Integer
    ''' <summary>
    ''' Both flags start False and become True only through the setters or a load from the bag.
    ''' </summary>
    Private _boundResponseValid As Boolean = False
    Private _boundResponse As Double
    Private _finalResponseValid As Boolean = False
    Private _finalResponse As Double
    Private _preConcResult As PreConcResults = PreConcResults.None
    Private _aimForReadyReason As AimForReadyReasons = AimForReadyReasons.None
    ''' <summary>
    ''' Guards only the public setters of the cycle, the responses, the pre-concentration result and
    ''' the ready reason; the other fields are fixed after construction.
    ''' </summary>
    Private _readOnly As Boolean
    Private _detection As String

    Public Property Detection() As String
        Get
            Return _detection
        End Get
        Set(ByVal value As String)
            _detection = value
        End Set
    End Property

    Public Property Flowcell() As Integer
        Get
            Return _flowcell
        End Get
        Set(ByVal value As Integer)
            _flowcell = value
        End Set
    End Property

    ''' <summary>
    ''' Cycle.CycleNumber writes here for every result it owns; the results it creates are writable,
    ''' so that path does not hit the read-only check.
    ''' </summary>
    Public Property CycleNumber() As Integer
        Get
            Return _cycle
        End Get
        Set(ByVal value As Integer)
            If _readOnly Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotModifyReadOnlyFlowcellResults, "CycleNumber")
            _cycle = value
        End Set
    End Property

    Public ReadOnly Property ChipName() As String
        Get
            Return _chipName
        End Get
    End Property

    Public ReadOnly Property Procedure() As ImmobilizationProcedure
        Get
            Return _procedure
        End Get
    End Property

    Public ReadOnly Property MethodName() As String
        Get
            Return _methodName
        End Get
    End Property

    Public ReadOnly Property MethodIsCustom() As Boolean
        Get
            Return _methodIsCustom
        End Get
    End Property

    Public ReadOnly Property LigandSolution() As String
        Get
            Return _ligandSolution
        End Get
    End Property

    Public ReadOnly Property LigandMolecularWeightIsAvailable() As Boolean
        Get
            Return _ligandMolecularWeightIsAvailable
        End Get
    End Property

    Public ReadOnly Property LigandMolecularWeight() As Integer
        Get
            Return _ligandMolecularWeight
        End Get
    End Property

    Public ReadOnly Property IsBoundResponseAvailable() As Boolean
        Get
            Return _boundResponseValid
        End Get
    End Property

    ''' <summary>
    ''' Assigning marks the value available, and nothing here clears the flag again except a load
    ''' from the bag.
    ''' </summary>
    Public Property BoundResponse() As Double
        Get
            Return _boundResponse
        End Get
        Set(ByVal value As Double)
            If _readOnly Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotModifyReadOnlyFlowcellResults, "BoundResponse")
            _boundResponseValid = True
            _boundResponse = value
        End Set
    End Property

    Public ReadOnly Property IsFinalResponseAvailable() As Boolean
        Get
            Return _finalResponseValid
        End Get
    End Property

    Public Property FinalResponse() As Double
        Get
            Return _finalResponse
        End Get
        Set(ByVal value As Double)
            If _readOnly Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotModifyReadOnlyFlowcellResults, "FinalResponse")
            _finalResponseValid = True
            _finalResponse = value
        End Set
    End Property

    Public Property PreConcResult() As PreConcResults
        Get
            Return _preConcResult
        End Get
        Set(ByVal value As PreConcResults)
            If _readOnly Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotModifyReadOnlyFlowcellResults, "PreConcResult")
            _preConcResult = value
        End Set
    End Property

    Public Property AimForReadyReason() As AimForReadyReasons
        Get
            Return _aimForReadyReason
        End Get
        Set(ByVal value As AimForReadyReasons)
            If _readOnly Then Throw New ImmobilizationException(ImmobilizationExceptionType.CannotModifyReadOnlyFlowcellResults, "AimForReadyReason")
            _aimForReadyReason = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing, without creating a bag, when the results bags hold none for this flow cell;
    ''' otherwise the loaded instance is read-only.
    ''' </summary>
    Public Shared Function TryLoadFlowcellResults(ByVal flowcell As Integer) As FlowcellResults
        Dim TryFlowcellResults As FlowcellResults = New FlowcellResults(flowcell)
        If TryFlowcellResults.BagIO(BagIODirection.FromBag) Then
            Return TryFlowcellResults
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes a snapshot of the cycle's settings at this moment. The cycle number is whatever the
    ''' Cycle held then and is updated later through Cycle.CycleNumber.
    ''' </summary>
    Public Sub New(ByVal cycle As Cycle, ByVal flowCell As Integer)
        _flowcell = flowCell
        _cycle = cycle.CycleNumber
        _chipName = cycle.UseChip.DisplayName
        _procedure = cycle.Procedure
        _methodName = cycle.MethodName
        _methodIsCustom = cycle.MethodIsCustom
        _ligandSolution = cycle.LigandSolution
        _ligandMolecularWeightIsAvailable = cycle.LigandMolecularWeightIsAvailable
        _ligandMolecularWeight = cycle.LigandMolecularWeight
        _detection = cycle.DetectionText
        _readOnly = False
    End Sub

    ''' <summary>
    ''' Used only for loading: every other field stays at its declared default until BagIO fills it.
    ''' </summary>
    Private Sub New(ByVal flowcell As Integer)
        _flowcell = flowcell
        _readOnly = True
    End Sub

    ''' <summary>
    ''' Returns whether the bag "Flowcell N" existed before the call. Reading from a missing bag
    ''' returns False without creating it; writing creates the bag when it is missing.
    ''' </summary>
    Public Function BagIO(ByVal direction As BagIODirection) As Boolean
        Dim bagName As String = "Flowcell " & _flowcell.ToString
        Dim wasAlreadyInTemplate As Boolean = WizardService_gb.ResultsPropertyBags.ContainsBag(bagName)
        If Not wasAlreadyInTemplate AndAlso (direction = BagIODirection.FromBag) Then Return False
        Dim bag As XmlBag = WizardService_gb.ResultsPropertyBags.GetOrCreateXmlBag(bagName)
        If (direction = BagIODirection.FromBag) Then
            ' When a key is absent, the cycle becomes 1, the procedure TimeAndFlow, the molecular
            ' weight -1 with availability False, and both responses unavailable. Other fields keep
            ' their current values.
            _cycle = bag.GetInteger("Cycle", 1)
            _chipName = bag.GetString("ChipName", _chipName)
            _procedure = CType(bag.GetInteger("Procedure", CInt(ImmobilizationProcedure.TimeAndFlow)), ImmobilizationProcedure)
            ' The custom flag is read before the method name because UpdateMethodName receives it.
            _methodIsCustom = bag.GetBoolean("MethodIsCustom", _methodIsCustom)
            _methodName = UpdateMethodName(bag.GetString("MethodName", _methodName), _methodIsCustom)
            _ligandSolution = bag.GetString("Ligand", _ligandSolution)
            _ligandMolecularWeightIsAvailable = bag.GetBoolean("LigandMolecularWeightIsAvailable", False)
            _ligandMolecularWeight = bag.GetInteger("LigandMolecularWeight", -1)
            _boundResponseValid = bag.GetBoolean("BoundAvailable", False)
            ' A value is read only when its flag says it was stored, matching the write side
            ' below, which skips it when it is not available.
            If _boundResponseValid Then _boundResponse = bag.GetDouble("Bound", _boundResponse)
            _finalResponseValid = bag.GetBoolean("FinalAvailable", False)
            If _finalResponseValid Then _finalResponse = bag.GetDouble("Final", _finalResponse)
            _preConcResult = CType(bag.GetInteger("PreConcResult", CInt(PreConcResults.None)), PreConcResults)
            _aimForReadyReason = CType(bag.GetInteger("AimForReadyReason", CInt(AimForReadyReasons.None)), AimForReadyReasons)
            _detection = bag.GetString("DetectionText", _detection)
        Else
            bag.SetInteger("Cycle", _cycle)
            bag.SetString("ChipName", _chipName)
            bag.SetInteger("Procedure", CInt(_procedure))
            bag.SetString("MethodName", _methodName)
            bag.SetBoolean("MethodIsCustom", _methodIsCustom)
            bag.SetString("Ligand", _ligandSolution)
            bag.SetBoolean("LigandMolecularWeightIsAvailable", _ligandMolecularWeightIsAvailable)
            bag.SetInteger("LigandMolecularWeight", _ligandMolecularWeight)
            bag.SetBoolean("BoundAvailable", _boundResponseValid)
            If _boundResponseValid Then bag.SetDouble("Bound", _boundResponse)
            bag.SetBoolean("FinalAvailable", _finalResponseValid)
            If _finalResponseValid Then bag.SetDouble("Final", _finalResponse)
            bag.SetInteger("PreConcResult", CInt(_preConcResult))
            bag.SetInteger("AimForReadyReason", CInt(_aimForReadyReason))
            bag.SetString("DetectionText", _detection)
        End If
        Return wasAlreadyInTemplate
    End Function

End Class
