' Exposes the parameters of a command whose class name is "General", stored as data classifier
' objects looked up by key and cast to a typed value. Boolean flags kept in private fields act as
' checkboxes: while a flag is off, the gated getters return 0 or an empty string and their setters
' drop writes. Setting a flag calls the matching Update*Field method, raises its own event and
' then VariableStatusChanged. The Purpose setter runs the larger sequence: it handles report
' points, updates constraints and co-inject fields, resets flags and checks the flow path. The
' Is*Variable properties report whether a field is marked variable and return False when its
' classifier is absent.
Imports Solrato.MethodRun.Model

Partial Public Class Other
    Inherits BaseCommand
#Region "Member data variables"

#End Region

#Region "Events"
    'Events 
    Public Event useDissociationTimeChanged As useDissociationTimeChangedEventHandler
    Public Event MixWithSolutionChanged As MixWithSolutionChangedEventHandler
    Public Event MixWithFractionChanged As MixWithFractionChangedEventHandler
    Public Event SolutionChanged As SolutionChangedEventHandler
    Public Event Solution2Changed As Solution2ChangedEventHandler
    Public Event ContactTime2Changed As ContactTime2ChangedEventHandler
    Public Event Predip2Changed As Predip2ChangedEventHandler
    Public Event FlowPathChanged As FlowPathChangedEventHandler
    Public Event UseMixStabilizationPeriodChanged As UseMixStabilizationPeriodChangedEventHandler
    ''' <summary>
    ''' Raised by the MixStabilizationPeriod setter, so handlers must attach by exactly this name.
    ''' </summary>
    Public Event MixStabiliationPeriodChanged As MixStabiliationPeriodChangedEventHandler
#End Region

#Region "Properties"
    'The name for this command class. 
    Public Shared ReadOnly Property className() As String
        Get
            ' Shared, so callers can read the command class name without an instance.
            Return "General"
        End Get
    End Property

    'Main Solution name property
    Public Property SolutionName() As String
        Get
            ' No null check here, unlike SolutionName2, so this classifier must exist: a missing
            ' one makes the cast yield Nothing and reading Value throws.
            Return CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal Value As String)
            ' This setter raises no event, unlike the FlowRate and ContactTime setters.
            CType(CType(GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME), FieldData).Value, StringValue).Value = Value
        End Set
    End Property

    'Second Solution name property
    Public Property SolutionName2() As String
        Get
            ' The second solution is optional, and an empty string is returned when its classifier
            ' is absent.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            If dc Is Nothing Then
                Return ""
            End If
            Return CType(CType(dc, FieldData).Value, StringValue).Value
        End Get
        Set(ByVal Value As String)
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            ' When the classifier is absent the write is dropped without error.
            If dc IsNot Nothing Then
                CType(CType(dc, FieldData).Value, StringValue).Value = Value
            End If
        End Set
    End Property

    'Purpose property
    Public Property Purpose() As String
        Get
            Return _purpose
        End Get
        Set(ByVal Value As String)
            ' Records whether report points were removed so that they can be added back after all
            ' purpose-dependent state is rebuilt.
            Dim addReportPoints As Boolean = False

            ' Assigning the current purpose again does nothing and raises no PurposeChanged.
            If _purpose <> Value Then
                ' Report points are touched only when the change enters or leaves the co-inject
                ' purpose, and never while loading. For example, a change from co-inject to
                ' another purpose removes the points here and re-adds them at the end.
                If Not _duringLoad AndAlso (_purpose.Equals(_PURPOSE_COINJECT) OrElse Value.Equals(_PURPOSE_COINJECT)) Then
                    MethodManager.Instance.FetchCycleAdapter(CycleReference.Id).RemoveAllReportPointsForCommand(Id)
                    addReportPoints = True
                End If

                ' The field is updated before the constraint, field and flag updates below run.
                _purpose = Value

                UpdateConstraintValues(Value)

                ' The co-inject purpose also switches mixing off through UseMix, which raises
                ' useMixChanged and VariableStatusChanged as well.
                If Value.Equals(_PURPOSE_COINJECT) Then
                    UpdateCoInjectSpecificFields(True)
                    UseMix = False
                Else
                    UpdateCoInjectSpecificFields(False)
                End If
                ' Every real purpose change switches dissociation time back on and then has the
                ' flow path checked against the new state.
                UseDissociationTime = True
                EnsureValidFlowPath()

                ' Re-adding comes last, so the report points are built from the updated purpose
                ' and fields.
                If addReportPoints Then
                    Me.AddReportPoints()
                End If

                RaiseEvent PurposeChanged()
            End If
        End Set
    End Property

    'Flow Rate property
    Public Property FlowRate() As Integer
        Get
            Return CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            ' The event is raised after every write, even when the value is unchanged.
            CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent FlowRateChanged()
        End Set
    End Property

    Public Property FlowPath() As String
        Get
            ' Flow path is stored as a plain string value; its validity is checked by
            ' EnsureValidFlowPath after purpose changes.
            Return CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value
        End Get
        Set(ByVal Value As String)
            CType(CType(GetDataClassifierObject(_DYN_DATA_FLOW_PATH), FieldData).Value, StringValue).Value = Value
            RaiseEvent FlowPathChanged()
        End Set
    End Property
    'Contact Time property
    Public Property ContactTime() As Integer
        Get
            Return CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            CType(CType(GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value, IntegerRangeValue).Value = Value
            RaiseEvent ContactTimeChanged()
        End Set
    End Property

    'Second Contact Time property
    Public Property ContactTime2() As Integer
        Get
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2)
            If dc Is Nothing Then
                ' -1 is returned as a sentinel when there is no second contact time classifier, so
                ' callers must treat negative values as absent.
                Return -1 'invalid value
            End If
            Return CType(CType(dc, FieldData).Value, IntegerRangeValue).Value
        End Get
        Set(ByVal Value As Integer)
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2)
            If dc IsNot Nothing Then
                ' The event is raised only when the value was actually stored.
                CType(CType(dc, FieldData).Value, IntegerRangeValue).Value = Value
                ' A second contact time change is reported through its own event.
                RaiseEvent ContactTime2Changed()
            End If
        End Set
    End Property

    'Dissociation Time property
    Public Property DissociationTime() As Integer
        Get
            ' While dissociation time is off, 0 is returned but the stored value is kept, so
            ' switching the flag back on shows the old value again.
            If UseDissociationTime Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            ' While the flag is off, writes are dropped and no DissociationTimeChanged is raised.
            If UseDissociationTime Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value, IntegerRangeValue).Value = Value
                RaiseEvent DissociationTimeChanged()
            End If
        End Set
    End Property

    'Stabilization Period property
    Public Property StabilizationPeriod() As Integer
        Get
            ' Gated the same way as dissociation time: 0 while UseStabilizationPeriod is off, and
            ' the stored value is kept.
            If UseStabilizationPeriod Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If UseStabilizationPeriod Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value = Value
                RaiseEvent StabilizationPeriodChanged()
            End If
        End Set
    End Property

    'Extra Wash with property
    Public Property ExtraWashWith() As String
        Get
            ' Returns an empty string while extra wash is off.
            If UseExtraWash Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' No event is raised here; ExtraWashWithChanged comes from the ExtraWashPosition
            ' setter instead.
            If UseExtraWash Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value, StringValue).Value = Value
            End If
        End Set
    End Property

    'Mix with Solution property
    Public Property MixWithSolution() As String
        Get
            ' Mix fields read as an empty string or 0 while UseMix is off, which the co-inject
            ' purpose forces.
            If UseMix Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Value, StringValue).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            If UseMix Then
                ' This setter raises no event, while the MixWithFraction setter does.
                CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION), FieldData).Value, StringValue).Value = Value
            End If
        End Set
    End Property

    'Mix with Fraction property 
    Public Property MixWithFraction() As Integer
        Get
            If UseMix Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Value, IntegerRangeValue).Value
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If UseMix Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION), FieldData).Value, IntegerRangeValue).Value = Value
                RaiseEvent MixWithFractionChanged()
            End If
        End Set
    End Property

    Public Property MixStabilizationPeriod() As Integer
        Get
            ' Gated by its own flag, not by UseMix, so it can read nonzero while mixing is off.
            If UseMixStabilizationPeriod Then
                Return CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value
            End If

            Return 0
        End Get
        Set(ByVal Value As Integer)
            If UseMixStabilizationPeriod Then
                CType(CType(GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD), FieldData).Value, IntegerRangeValue).Value = Value
                RaiseEvent MixStabiliationPeriodChanged()
            End If
        End Set
    End Property

    'Not visible in UI
    Friend Property ExtraWashPosition() As String
        Get
            ' Unlike the other fields, this one is a SystemData holding a PositionValue, and it is
            ' not gated by UseExtraWash.
            Return CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).Value, PositionValue).Value
        End Get
        Set(ByVal Value As String)
            CType(CType(GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_POS), SystemData).Value, PositionValue).Value = Value
            ' A position change is reported through ExtraWashWithChanged.
            RaiseEvent ExtraWashWithChanged()
        End Set
    End Property

    'Predip Checkbox property
    Public Property Predip() As Boolean
        Get
            Return _usePredip
        End Get
        Set(ByVal Value As Boolean)
            ' There is no equality check, so setting the same value again re-runs
            ' UpdatePredipFields and raises the event.
            _usePredip = Value
            UpdatePredipFields(Value)
            RaiseEvent PredipChanged()
        End Set
    End Property

    'Predip2 Checkbox property
    Public Property Predip2() As Boolean
        Get
            Return _usePredip2
        End Get
        Set(ByVal Value As Boolean)
            ' Works like Predip but has its own field, update method and event.
            _usePredip2 = Value
            UpdatePredip2Fields(Value)
            RaiseEvent Predip2Changed()
        End Set
    End Property

    'Dissociation Time Checkbox property
    Public Property UseDissociationTime() As Boolean
        Get
            Return _useDissociationTime
        End Get
        Set(ByVal Value As Boolean)
            ' The field is set before UpdateDissociationTimeField, so that method and the handlers
            ' see the new flag. VariableStatusChanged follows because the set of active fields
            ' changed.
            _useDissociationTime = Value
            UpdateDissociationTimeField(Value)
            RaiseEvent useDissociationTimeChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    'Mix Checkbox property
    Public Property UseMix() As Boolean
        Get
            Return _useMix
        End Get
        Set(ByVal Value As Boolean)
            ' The field is set before UpdateMixField, the same order used for UseDissociationTime.
            _useMix = Value
            UpdateMixField(Value)
            RaiseEvent useMixChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    Public Property UseMixStabilizationPeriod() As Boolean
        Get
            Return _useMixWithStabilizationPeriod
        End Get
        Set(ByVal Value As Boolean)
            ' Controls only MixStabilizationPeriod, independently of UseMix.
            _useMixWithStabilizationPeriod = Value
            UpdateMixStabilizationPeriodField(Value)
            RaiseEvent UseMixStabilizationPeriodChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    'Stabilization Period Checkbox property
    Public Property UseStabilizationPeriod() As Boolean
        Get
            Return _useStabilizationPeriod
        End Get
        Set(ByVal Value As Boolean)
            ' Here the update runs before the field changes, so during
            ' UpdateStabilizationPeriodField the property still returns the previous value. Keep
            ' this order when editing.
            UpdateStabilizationPeriodField(Value)
            _useStabilizationPeriod = Value
            RaiseEvent UseStabilizationPeriodChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property

    'Extra Wash Checkbox property
    Public Property UseExtraWash() As Boolean
        Get
            Return _useExtraWash
        End Get
        Set(ByVal Value As Boolean)
            ' Same order as UseStabilizationPeriod: UpdateExtraWashField runs while UseExtraWash
            ' still holds the old value.
            UpdateExtraWashField(Value)
            _useExtraWash = Value
            RaiseEvent UseExtraWashChanged()
            RaiseEvent VariableStatusChanged()
        End Set
    End Property
#End Region

#Region "Methods"
    'Checks if the solution name property is variable
    Friend ReadOnly Property IsSolutionNameVariable() As Boolean
        Get
            ' An absent classifier counts as not variable rather than an error.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property
    'Checks if the second solution name property is variable
    Friend ReadOnly Property IsSolutionName2Variable() As Boolean
        Get
            ' Returns False when the optional second solution classifier does not exist.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_SOLUTION_NAME2)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property
    'Checks if the flow rate property is variable
    Friend ReadOnly Property IsFlowRateVariable() As Boolean
        Get
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_FLOW)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property
    'Checks if the contact time is variable
    Friend ReadOnly Property IsContactTimeVariable() As Boolean
        Get
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property
    'Checks if the second contact time is variable
    Friend ReadOnly Property IsContactTime2Variable() As Boolean
        Get
            ' Returns False when the optional second contact time classifier does not exist.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_CONTACT_TIME2)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property

    'Checks if the dissociation time is variable
    Friend ReadOnly Property IsDissociationTimeVariable() As Boolean
        Get
            ' This check ignores UseDissociationTime, so it can return True while the getter
            ' returns 0.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property

    'Checks if the extra wash with property is variable
    Friend ReadOnly Property IsExtraWashVariable() As Boolean
        Get
            ' This check ignores UseExtraWash and looks only at the stored field.
            Dim dc As DataClassifierBase = GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            If dc Is Nothing Then
                Return False
            End If
            Return CType(dc, FieldData).IsVariable
        End Get
    End Property
#End Region

End Class
