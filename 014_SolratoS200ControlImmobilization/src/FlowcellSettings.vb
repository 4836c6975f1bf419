' Holds the immobilization settings for one flow cell, starting from the defaults in the field
' declarations, and moves them between objects and a persisted template. CopyTo writes every field
' into another instance, which is how Cycle takes over a flow cell's settings in its constructor.
' Clone makes a shallow copy of the same runtime type. BagIO reads or writes the same fields in
' the template bag named after the flow cell number. The fields are Protected so a subclass can
' read them directly; _useFlowcell is the exception and is reached through its property.
Imports System

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

Class FlowcellSettings
    Private _useFlowcell As Boolean = True
    Protected _procedure As ImmobilizationProcedure = ImmobilizationProcedure.TimeAndFlow
    Protected _methodName As String = ""
    Protected _methodIsCustom As Boolean = False
    Protected _ligandSolution As String = ""
    Protected _ligandMolecularWeightIsAvailable As Boolean = False
    ''' <summary>
    ''' Paired with _ligandMolecularWeightIsAvailable, which starts False; the two are always copied
    ''' and persisted together.
    ''' </summary>
    Protected _ligandMolecularWeight As Integer = -1
    Protected _diluteLigand As Boolean = False
    Protected _diluteWithPercent As Integer = 90
    Protected _diluteWithSolution As String = ""
    Protected _targetLevel As Integer = 10000
    Protected _regenerationSolution As String = ""
    Protected _contactTime As Integer = InjectSupport.DEFAULT_CONTACTTIME
    Protected _flowRate As Integer = FlowSupport.DEFAULT_FLOW
    ''' <summary>
    ''' Compared against the same [SINGLE] constant that FlowcellOption switches on, and persisted
    ''' under the key DetectionType rather than under a mode name.
    ''' </summary>
    Protected _immobMode As Integer = [SINGLE]
    Protected _detectionText As String = ""

    Public Property DetectionText() As String
        Get
            Return _detectionText
        End Get
        Set(ByVal Value As String)
            _detectionText = Value
        End Set
    End Property

    Public Property ImobilizationMode() As Integer
        Get
            Return _immobMode
        End Get
        Set(ByVal Value As Integer)
            _immobMode = Value
        End Set
    End Property

    Public Property UseFlowcell() As Boolean
        Get
            Return _useFlowcell
        End Get
        Set(ByVal Value As Boolean)
            _useFlowcell = Value
        End Set
    End Property

    Public Property Procedure() As ImmobilizationProcedure
        Get
            Return _procedure
        End Get
        Set(ByVal Value As ImmobilizationProcedure)
            _procedure = Value
        End Set
    End Property

    Public Property MethodName() As String
        Get
            Return _methodName
        End Get
        Set(ByVal Value As String)
            _methodName = Value
        End Set
    End Property

    Public Property MethodIsCustom() As Boolean
        Get
            Return _methodIsCustom
        End Get
        Set(ByVal Value As Boolean)
            _methodIsCustom = Value
        End Set
    End Property

    Public Property LigandSolution() As String
        Get
            Return _ligandSolution
        End Get
        Set(ByVal Value As String)
            _ligandSolution = Value
        End Set
    End Property

    Public Property LigandMolecularWeightIsAvailable() As Boolean
        Get
            Return _ligandMolecularWeightIsAvailable
        End Get
        Set(ByVal Value As Boolean)
            _ligandMolecularWeightIsAvailable = Value
        End Set
    End Property

    Public Property LigandMolecularWeight() As Integer
        Get
            Return _ligandMolecularWeight
        End Get
        Set(ByVal Value As Integer)
            _ligandMolecularWeight = Value
        End Set
    End Property

    Public Property DiluteLigand() As Boolean
        Get
            Return _diluteLigand
        End Get
        Set(ByVal Value As Boolean)
            _diluteLigand = Value
        End Set
    End Property

    Public Property DiluteWithPercent() As Integer
        Get
            Return _diluteWithPercent
        End Get
        Set(ByVal Value As Integer)
            _diluteWithPercent = Value
        End Set
    End Property

    Public Property DiluteWithSolution() As String
        Get
            Return _diluteWithSolution
        End Get
        Set(ByVal Value As String)
            _diluteWithSolution = Value
        End Set
    End Property

    Public Property TargetLevel() As Integer
        Get
            Return _targetLevel
        End Get
        Set(ByVal Value As Integer)
            _targetLevel = Value
        End Set
    End Property

    Public Property RegenerationSolution() As String
        Get
            Return _regenerationSolution
        End Get
        Set(ByVal Value As String)
            _regenerationSolution = Value
        End Set
    End Property

    Public Property ContactTime() As Integer
        Get
            Return _contactTime
        End Get
        Set(ByVal Value As Integer)
            _contactTime = Value
        End Set
    End Property

    Public Property FlowRate() As Integer
        Get
            Return _flowRate
        End Get
        Set(ByVal Value As Integer)
            _flowRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies field by field, including the private _useFlowcell, which a subclass could not set
    ''' itself. A field added to this class must be added here and in both branches of BagIO, or it
    ''' is dropped when settings are copied into a Cycle or saved.
    ''' </summary>
    Public Sub CopyTo(ByVal target As FlowcellSettings)
        target._useFlowcell = _useFlowcell
        target._procedure = _procedure
        target._methodName = _methodName
        target._methodIsCustom = _methodIsCustom
        target._ligandSolution = _ligandSolution
        target._ligandMolecularWeightIsAvailable = _ligandMolecularWeightIsAvailable
        target._ligandMolecularWeight = _ligandMolecularWeight
        target._diluteLigand = _diluteLigand
        target._diluteWithPercent = _diluteWithPercent
        target._diluteWithSolution = _diluteWithSolution
        target._targetLevel = _targetLevel
        target._regenerationSolution = _regenerationSolution
        target._contactTime = _contactTime
        target._flowRate = _flowRate
        target._immobMode = _immobMode
        target._detectionText = _detectionText
    End Sub

    ''' <summary>
    ''' MemberwiseClone keeps the runtime type and copies field references, so cloning a Cycle
    ''' yields a Cycle that shares its results list, method and chip with the original.
    ''' </summary>
    Public Function Clone() As FlowcellSettings
        Return CType(Me.MemberwiseClone, FlowcellSettings)
    End Function

    Public Function BagIO(ByVal template As XmlBagCollection, ByVal direction As BagIODirection, ByVal flowcell As Integer) As Boolean
        ' Bags are named by flow cell number, e.g. flow cell 3 uses "Flowcell 3", so the same
        ' number must be passed for reading and for writing.
        Dim bagName As String = "Flowcell " & flowcell.ToString
        ' Checked before GetOrCreateXmlBag is called, so the return value reports whether the bag
        ' existed before this call.
        Dim wasAlreadyInTemplate As Boolean = template.ContainsBag(bagName)
        Dim bag As XmlBag = template.GetOrCreateXmlBag(bagName)
        If (direction = BagIODirection.FromBag) Then
            _useFlowcell = bag.GetBoolean("UseFlowcell", _useFlowcell)
            ' The procedure enum is stored as its integer value and cast back to the enum here.
            _procedure = CType(bag.GetInteger("Procedure", CInt(_procedure)), ImmobilizationProcedure)
            ' CustomMethod must be read before MethodName, because UpdateMethodName receives the
            ' custom flag read on this line.
            _methodIsCustom = bag.GetBoolean("CustomMethod", _methodIsCustom)
            _methodName = UpdateMethodName(bag.GetString("MethodName", _methodName), _methodIsCustom)
            _ligandSolution = bag.GetString("Ligand", _ligandSolution)
            _ligandMolecularWeightIsAvailable = bag.GetBoolean("LigandMolecularWeightIsAvailable", _ligandMolecularWeightIsAvailable)
            _ligandMolecularWeight = bag.GetInteger("LigandMolecularWeight", _ligandMolecularWeight)
            _diluteLigand = bag.GetBoolean("DiluteLigand", _diluteLigand)
            _diluteWithPercent = bag.GetInteger("DilutePercent", _diluteWithPercent)
            _diluteWithSolution = bag.GetString("DiluteWith", _diluteWithSolution)
            _targetLevel = bag.GetInteger("TargetLevel", _targetLevel)
            _regenerationSolution = bag.GetString("Regeneration", _regenerationSolution)
            _contactTime = bag.GetInteger("ContactTime", _contactTime)
            ' Key names differ from field names in places: Flow holds the flow rate, Ligand the
            ' ligand solution, DilutePercent and DiluteWith the dilution, and DetectionType the
            ' immobilization mode.
            _flowRate = bag.GetInteger("Flow", _flowRate)
            _detectionText = bag.GetString("DetectionText", _detectionText)
            _immobMode = bag.GetInteger("DetectionType", _immobMode)
        Else
            ' Every direction other than FromBag writes; the keys match those read above, so a
            ' written bag can be read back into the same fields.
            bag.SetBoolean("UseFlowcell", _useFlowcell)
            bag.SetInteger("Procedure", CInt(_procedure))
            ' The method name is written as stored, whereas reading passes it through
            ' UpdateMethodName.
            bag.SetString("MethodName", _methodName)
            bag.SetBoolean("CustomMethod", _methodIsCustom)
            bag.SetString("Ligand", _ligandSolution)
            bag.SetBoolean("LigandMolecularWeightIsAvailable", _ligandMolecularWeightIsAvailable)
            bag.SetInteger("LigandMolecularWeight", _ligandMolecularWeight)
            bag.SetBoolean("DiluteLigand", _diluteLigand)
            bag.SetInteger("DilutePercent", _diluteWithPercent)
            bag.SetString("DiluteWith", _diluteWithSolution)
            bag.SetInteger("TargetLevel", _targetLevel)

            bag.SetString("Regeneration", _regenerationSolution)
            bag.SetInteger("ContactTime", _contactTime)
            bag.SetInteger("Flow", _flowRate)
            bag.SetString("DetectionText", _detectionText)
            bag.SetInteger("DetectionType", _immobMode)

        End If
        Return wasAlreadyInTemplate
    End Function

End Class
