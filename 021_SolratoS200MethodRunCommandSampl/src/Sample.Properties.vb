' Exposes the settings of a sample command. Most values live in dynamic data fields: each is
' fetched from the base class by a key, cast to FieldData (or SystemData) and then to a typed
' holder (StringValue, IntegerRangeValue, FloatRangeValue, PositionValue). Many values are gated
' by a Use* flag or by Purpose; while gated off they read as 0 or an empty string and ignore
' writes. The Purpose setter drives most of the class: it switches the Use* flags, refreshes
' constraints and evaluation purpose, rebuilds this command's report points through the cycle
' adapter, and raises PurposeChanged last. Because gated accessors check their flag on every call,
' a flag must be enabled before its dependent value is written, or the write is dropped.
Imports System
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.MethodRun.Designer
Imports Solrato.S200.MethodRun.CommandCapture


Partial Public Class Sample
    Inherits BaseCommand

#Region "Events"

#End Region


#Region "Properties"

    ''' <summary>
    ''' Shared and declared Overloads, so it hides any ClassName of the base by name and returns a
    ''' fixed string without needing an instance.
    ''' </summary>
    Public Overloads Shared ReadOnly Property ClassName() As String
        Get
            Return "Sample"
        End Get
    End Property

    Public Property SampleName() As String
        Get
            ' The two-level cast assumes the key maps to a FieldData holding a StringValue. Any
            ' other type raises InvalidCastException, and a missing object gives Nothing and then
            ' a NullReferenceException on .Value. The same pattern applies to every field-backed
            ' property below.
            Return CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal value As String)
            CType(CType(MyBase.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).Value, StringValue).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Solution A used to pick up from when purpose is buffer injection
    ''' </summary>
    Public Property SolutionA() As String
        Get
            ' The getter returns a value only for buffer injection, but the setter below always
            ' writes. A value stored under another purpose is therefore kept and becomes visible
            ' once Purpose switches to buffer injection.
            If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData).Value, StringValue).Value
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData).Value, StringValue).Value = value
        End Set
    End Property

    Public Property AcidSolutionName() As String
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ACID_NAME), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal value As String)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ACID_NAME), FieldData).Value, StringValue).Value = value
        End Set
    End Property

    Public Property WaitAfterAcidification() As Integer
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal value As Integer)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME), FieldData).Value, IntegerRangeValue).Value = value
        End Set
    End Property

    Public Property NeutralizationSolutionName() As String
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal value As String)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME), FieldData).Value, StringValue).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in a private field rather than in dynamic data, so it has no field constraints and
    ''' raises no change event.
    ''' </summary>
    Public Property LigandName() As String
        Get
            Return _ligandName
        End Get
        Set(ByVal value As String)
            _ligandName = value
        End Set
    End Property

    Public Property SampleConcentration() As Double
        Get
            ' Unlike the integer fields, concentration is held in a FloatRangeValue, so it is read
            ' back as a Double.
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_CONC), FieldData).Value, FloatRangeValue).Value
        End Get
        Set(ByVal value As Double)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_CONC), FieldData).Value, FloatRangeValue).Value = value
        End Set
    End Property

    Public Property SampleMolecularWeight() As Integer
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MW), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal value As Integer)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MW), FieldData).Value, IntegerRangeValue).Value = value
        End Set
    End Property

    Public Property Purpose() As String
        Get
            Return _purpose
        End Get
        Set(ByVal value As String)

            ' Re-assigning the current purpose skips the whole reconfiguration. For single-cycle
            ' kinetics it still forces the evaluation purpose to kinetics/affinity and saves the
            ' previous one in _lastNonSCKEvaluationPurpose so it can be restored later.
            If _purpose = value Then
                If value = _PURPOSE_SCK Then
                    'This can happen if a method is imported for instance
                    If Not EvaluationPurpose = _EVALUATION_PURPOSE_KINETICS_AFFINITY Then
                        _lastNonSCKEvaluationPurpose = EvaluationPurpose
                        EvaluationPurpose = _EVALUATION_PURPOSE_KINETICS_AFFINITY
                    End If
                End If
                Exit Property
            End If
            ' These flags record which old or new purposes are involved. The report points can
            ' then be rebuilt after the new purpose and its flags have been applied.
            Dim ableToCreateAutomaticReportPoints As Boolean
            Dim removeUserDefinedReportPoints As Boolean
            Dim sckPurposeInvolved As Boolean
            Dim bufferInjectionPurposeInvolved As Boolean

            ' While _duringLoad is set, no report points are cleared and all four flags stay
            ' False, so the later rebuild blocks are skipped as well.
            If Not _duringLoad Then
                ' Entering or leaving binding-level screen clears this command's report points in
                ' its cycle, if the cycle has an adapter.
                If _purpose.Equals(_PURPOSE_BINDING_LEVEL_SCREEN) OrElse _
                    value.Equals(_PURPOSE_BINDING_LEVEL_SCREEN) Then
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                    ableToCreateAutomaticReportPoints = True
                End If
                If _purpose.Equals(_PURPOSE_SCREENING) OrElse _
                      value.Equals(_PURPOSE_SCREENING) Then
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                    removeUserDefinedReportPoints = True
                End If
                If _purpose.Equals(_PURPOSE_BUFFER_INJECTION) OrElse _
                    value.Equals(_PURPOSE_BUFFER_INJECTION) Then
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                    bufferInjectionPurposeInvolved = True
                End If
                ' Only the old purpose is tested. Equal values exit earlier, so old = SCK here
                ' means the command is leaving single-cycle kinetics.
                If _purpose.Equals(_PURPOSE_SCK) Then
                    sckPurposeInvolved = True
                End If
            End If


            ' Assigned before the flag changes below, so UpdateConstraintValues and the other
            ' helpers see the new purpose.
            _purpose = value

            ' Captures whether dissociation time was off and the value it then reported, which is
            ' 0 while it is disabled. Example: with the flag off it reads 0. After the Select
            ' turns it on it reads the stored field, say 120. Since 0 differs from 120, the value
            ' is re-assigned below.
            Dim checkDissociationTime As Boolean = Not UseDissociationTime
            Dim originalDissociationTime As Integer = DissociationTime
            ' Screening turns adaptive wash on and both extra wash and stabilization off.
            ' Binding-level screen turns all three off. Buffer injection enables the Solution A
            ' fields and leaves extra wash and stabilization as they were. Every branch turns
            ' dissociation time on.
            Select Case value
                Case _PURPOSE_SCREENING
                    UpdateSolutionAFileds(False)
                    UseExtraWash = False
                    UseStabilizationPeriod = False
                    UseAdaptiveWash = True
                    UseDissociationTime = True
                Case _PURPOSE_BINDING_LEVEL_SCREEN
                    UpdateSolutionAFileds(False)
                    UseExtraWash = False
                    UseStabilizationPeriod = False
                    UseAdaptiveWash = False
                    UseDissociationTime = True
                Case _PURPOSE_BUFFER_INJECTION
                    UpdateSolutionAFileds(True)
                    UseDissociationTime = True
                    UseAdaptiveWash = False
                Case Else
                    UpdateSolutionAFileds(False)
                    UseAdaptiveWash = False
                    UseDissociationTime = True
            End Select

            UpdateConstraintValues(value)

            ' Entering single-cycle kinetics saves the current evaluation purpose, then forces
            ' kinetics/affinity.
            If value = _PURPOSE_SCK Then
                _lastNonSCKEvaluationPurpose = EvaluationPurpose
                EvaluationPurpose = _EVALUATION_PURPOSE_KINETICS_AFFINITY
            End If

            ' True only for screening and binding-level screen.
            IncreasedSampleThorughput = value = _PURPOSE_SCREENING OrElse _
                value = _PURPOSE_BINDING_LEVEL_SCREEN
            If Not _duringLoad Then

                ' Leaving single-cycle kinetics restores the saved evaluation purpose. If that
                ' saved value equals kinetics/affinity, the EvaluationPurpose setter would do
                ' nothing because the value is unchanged. SetEvaluationPurpose is used instead so
                ' predefined values are still refreshed and the event is still raised.
                If sckPurposeInvolved AndAlso Not _lastNonSCKEvaluationPurpose Is Nothing Then
                    'For now just set the evaluation purpose to the last non sck found
                    If _lastNonSCKEvaluationPurpose.Equals(_EVALUATION_PURPOSE_KINETICS_AFFINITY) Then
                        SetEvaluationPurpose(_lastNonSCKEvaluationPurpose)
                    Else
                        EvaluationPurpose = _lastNonSCKEvaluationPurpose
                    End If
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then
                        MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                        CreatePredefinedReportPoints()
                    End If
                End If


                ' Any purpose change touching screening, binding-level screen or buffer injection
                ' clears this command's report points and recreates them with AddReportPoints.
                If ableToCreateAutomaticReportPoints OrElse removeUserDefinedReportPoints OrElse bufferInjectionPurposeInvolved Then
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then
                        MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                        AddReportPoints()
                    End If
                End If
            End If


            ' V240: Cases when changing Purpose

            Me.UpdateDynamicDataDescriptorsSpecificForMergedInjectionPurpose(False)

            ' Re-assigns the value to itself so the setter raises DissociationTimeChanged for a
            ' value that became visible only because the flag was switched on.
            If checkDissociationTime AndAlso originalDissociationTime <> DissociationTime Then
                Me.DissociationTime = Me.DissociationTime
            End If

            ' For single-cycle kinetics, predefined values and constraints are refreshed against
            ' the forced evaluation purpose. Report points are always cleared here, but they are
            ' recreated only when not loading.
            Select Case value
                Case _PURPOSE_SCK
                    UpdatePredefinedValues(EvaluationPurpose)
                    'Need to make sure that constraint values are properly updated.
                    UpdateConstraintValues(Purpose)

                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then
                        MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                        If Not _duringLoad Then
                            CreatePredefinedReportPoints()
                        End If
                    End If
            End Select

            ' Flow path validation runs after all flags have changed, and PurposeChanged is raised
            ' last so listeners see the final state.
            EnsureValidFlowPath()
            RaiseEvent PurposeChanged()
        End Set
    End Property

    Public Property NumberOfKinjects() As Integer
        Get
            Return _numberOfKinjects
        End Get
        Set(ByVal value As Integer)
            ' Equal values are ignored. A real change refreshes predefined values and constraints,
            ' then rebuilds the predefined report points.
            If Not _numberOfKinjects = value Then
                _numberOfKinjects = value

                Me.UpdatePredefinedValues(Me.EvaluationPurpose)
                'Need to make sure that constraint values are properly updated.
                Me.UpdateConstraintValues(Purpose)

                If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id) Is Nothing Then
                    ' CreatePredefinedReportPoints runs whether or not the removal returned True.
                    If Not MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id) Then
                        Console.WriteLine()
                    End If
                    CreatePredefinedReportPoints()
                End If

                RaiseEvent NumberOfKinjectsChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property MaxNoOfConcPerCycle() As Integer
        Get
            Return _maxNoOfConcPerCycle
        End Get
    End Property

    ''' <summary>
    ''' Derived from Purpose on every read, with no stored state.
    ''' </summary>
    Public ReadOnly Property UseSingleCycleKinetics() As Boolean
        Get
            Return Purpose = _PURPOSE_SCK
        End Get
    End Property

    Public Property EvaluationPurpose() As String
        Get
            Return _evaluationPurpose
        End Get
        Set(ByVal value As String)
            ' Skips equal values, so re-assigning the current value neither refreshes predefined
            ' values nor raises the event. Use SetEvaluationPurpose when that refresh is required.
            If Not _evaluationPurpose = value Then
                _evaluationPurpose = value
                UpdatePredefinedValues(value)
                RaiseEvent EvaluationPurposeChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unconditional form of the EvaluationPurpose setter. It always reapplies predefined values
    ''' and raises EvaluationPurposeChanged, even when the value is unchanged.
    ''' </summary>
    Public Sub SetEvaluationPurpose(ByVal value As String)
        _evaluationPurpose = value
        UpdatePredefinedValues(value)
        RaiseEvent EvaluationPurposeChanged()
    End Sub

    Public Property FlowRate() As Integer
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal value As Integer)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value, IntegerRangeValue).Value = value
            ' FlowRateChanged is raised on every write, including writes that do not change the
            ' value.
            RaiseEvent FlowRateChanged()
        End Set
    End Property

    Public Property FlowPath() As String
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal value As String)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value = value
            RaiseEvent FlowPathChanged()
        End Set
    End Property


    Public Property ContactTime() As Integer
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal value As Integer)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = value
            RaiseEvent ContactTimeChanged()
        End Set
    End Property

    Public Property DissociationTime() As Integer
        Get
            ' Reads 0 while disabled. The stored field value is kept, though, and reappears when
            ' UseDissociationTime is turned back on.
            If Me.UseDissociationTime Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            ' Writes while disabled are dropped silently and raise no event.
            If Me.UseDissociationTime Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value, IntegerRangeValue).Value = value
                RaiseEvent DissociationTimeChanged()
            End If
        End Set
    End Property

    Public Property SolutionAFirstContactTime() As Integer
        Get
            ' Gated by Purpose rather than by a Use* flag. Outside buffer injection it reads 0 and
            ' ignores writes.
            If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = value
                ' The first and second contact times share SolutionAContactTimeChanged, so
                ' listeners cannot tell from the event which one changed.
                RaiseEvent SolutionAContactTimeChanged()
            End If
        End Set
    End Property

    Public Property SolutionASecondContactTime() As Integer

        Get
            If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = value
                RaiseEvent SolutionAContactTimeChanged()
            End If
        End Set
    End Property

    Public Property StabilizationPeriod() As Integer
        Get
            ' Reads 0 and drops writes unless UseStabilizationPeriod is set.
            If Me.UseStabilizationPeriod Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.UseStabilizationPeriod Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value = value
                RaiseEvent StabilizationPeriodChanged()
            End If
        End Set
    End Property

    Public Property ExtraWashWith() As String
        Get
            ' Reads an empty string while extra wash is off. The setter raises no event;
            ' ExtraWashPosition raises ExtraWashWithChanged instead.
            If Me.UseExtraWash Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If Me.UseExtraWash Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value = value
            End If
        End Set
    End Property

    Public Property MixWithSolution() As String
        Get
            ' Both mix values are gated by UseMix. Only the fraction setter raises an event.
            If Me.UseMix Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If Me.UseMix Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Value, StringValue).Value = value
            End If
        End Set
    End Property

    Public Property MixWithFraction() As Integer
        Get
            If Me.UseMix Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.UseMix Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Value, IntegerRangeValue).Value = value
                RaiseEvent MixWithFractionChanged()
            End If
        End Set
    End Property

    Public Property MixStabilizationPeriod() As Integer
        Get
            ' Gated only by UseMixStabilizationPeriod, not by UseMix, so it can hold a value while
            ' mixing itself is off.
            If Me.UseMixStabilizationPeriod Then
                Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).Value, _
                IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.UseMixStabilizationPeriod Then
                CType(CType(Me.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).Value, _
                    IntegerRangeValue).Value = value
                RaiseEvent MixStabiliationPeriodChanged()
            End If
        End Set
    End Property

    Public Property AdaptiveWashSolution() As String
        Get
            ' The adaptive wash accessors are gated by UseAdaptiveWash and raise no events, so a
            ' change made here is not signalled.
            If UseAdaptiveWash Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If UseAdaptiveWash Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION), FieldData).Value, StringValue).Value = value
            End If
        End Set
    End Property

    Public Property AdaptiveWashValue() As Integer
        Get
            If UseAdaptiveWash Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If UseAdaptiveWash Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE), FieldData).Value, IntegerRangeValue).Value = value
            End If
        End Set
    End Property

    Friend Property ExtraWashPosition() As String
        Get
            ' Backed by SystemData with a PositionValue rather than FieldData. It is not gated by
            ' UseExtraWash, and it raises ExtraWashWithChanged on every write.
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).Value, PositionValue).Value
        End Get
        Set(ByVal value As String)
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).Value, PositionValue).Value = value
            RaiseEvent ExtraWashWithChanged()
        End Set
    End Property

    Public Property Predip() As Boolean
        Get
            Return _usePredip
        End Get
        Set(ByVal value As Boolean)
            ' Raises PredipChanged even when the value is unchanged. UpdatePredipFields runs
            ' first, so listeners see the updated fields.
            _usePredip = value
            UpdatePredipFields(value)
            RaiseEvent PredipChanged()
        End Set
    End Property

    Public Property UseDissociationTime() As Boolean
        Get
            Return _useDissociationTime
        End Get
        Set(ByVal value As Boolean)
            ' The flag is stored before UpdateDissociationTimeField runs, so the field update
            ' already sees the new state.
            _useDissociationTime = value
            UpdateDissociationTimeField(value)
            RaiseEvent UseDissociationTimeChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property UseMix() As Boolean
        Get
            Return _useMix
        End Get
        Set(ByVal value As Boolean)
            _useMix = value
            UpdateMixField(value)
            RaiseEvent UseMixChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property UseMixStabilizationPeriod() As Boolean
        Get
            Return _useMixWithStabilizationPeriod
        End Get
        Set(ByVal value As Boolean)
            _useMixWithStabilizationPeriod = value
            UpdateMixStabilizationPeriodField(value)
            RaiseEvent UseMixStabilizationPeriodChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property UseStabilizationPeriod() As Boolean
        Get
            Return _useStabilizationPeriod
        End Get
        Set(ByVal value As Boolean)
            ' Here the field update runs before the flag is stored. While
            ' UpdateStabilizationPeriodField runs, UseStabilizationPeriod still returns the old
            ' value. UseExtraWash below follows the same order.
            UpdateStabilizationPeriodField(value)
            _useStabilizationPeriod = value
            RaiseEvent UseStabilizationPeriodChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property UseExtraWash() As Boolean
        Get
            Return _useExtraWash
        End Get
        Set(ByVal value As Boolean)
            UpdateExtraWashField(value)
            _useExtraWash = value
            RaiseEvent UseExtraWashChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    ''' <summary>
    ''' A plain flag. It updates no field and raises no event.
    ''' </summary>
    Public Property UseExtraWashWithBuffer() As Boolean
        Get
            Return _useExtraWashWithBuffer
        End Get
        Set(ByVal value As Boolean)
            _useExtraWashWithBuffer = value
        End Set
    End Property

    Public Property UseAdaptiveWash() As Boolean
        Get
            Return _useAdaptiveWash
        End Get
        Set(ByVal value As Boolean)
            ' Purpose sets this flag on every change, so a value set directly is overwritten by
            ' the next Purpose change.
            _useAdaptiveWash = value
            UpdateAdaptiveWashField(value)
            RaiseEvent UseAdaptiveWashChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

#End Region

End Class
