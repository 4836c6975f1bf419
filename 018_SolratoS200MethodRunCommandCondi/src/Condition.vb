' Defines an if-condition command that compares values of result report points. A second
' comparison can be joined to the first with AND or OR, and the command reports whether the
' condition held for the current cycle. Editing goes through change-notifying properties,
' SaveCondition and LoadConditon persist the settings as child elements, and Verify checks the
' configuration against the cycle's report points. At run time EvaluateCondition resolves each
' flow path through the detection adapter, fetches report points from MethodManager, builds an
' expression text and hands it to ExpressionEvaluator. Initialize must run before the flow-path
' methods or evaluation, because it obtains the detection adapter they all read.
Option Explicit On 

Imports System.Text
Imports System.Collections.Specialized
Imports Solrato.MethodRun.Model
Imports Solrato.MethodRun.Util
Imports Solrato.Math.ExpressionEvaluator

''' <summary>
''' Holds the operands of both comparisons, their then-actions and their stabilization periods, and
''' keeps the detection adapter to resolve flow paths. The then-actions are also pushed into the
''' ConditionCommand base as commandType statuses.
''' </summary>
Public Class Condition
    Inherits ConditionCommand

#Region "  Constants  "

    ''' <summary>
    ''' These names label child elements that SaveCondition creates and LoadConditon reads back with
    ''' SelectSingleNode, so renaming one stops previously saved methods from loading. The two
    ''' stabilization-period names are written only when the matching action is the stabilization
    ''' period.
    ''' </summary>
    Private Const _ADAPTIVE_RESPONSE_TYPE1_ATTRIBUTE_NAME As String = "responseType1"
    Private Const _ADAPTIVE_REPORT_POINT1_ATTRIBUTE_NAME As String = "reportPoint1"
    Private Const _ADAPTIVE_FLOWPATH1_ATTRIBUTE_NAME As String = "flowPath1"
    Private Const _ADAPTIVE_COMPARISION1_ATTRIBUTE_NAME As String = "comparision"
    Private Const _ADAPTIVE_RESPONSE_TYPE2_ATTRIBUTE_NAME As String = "responseType2"
    Private Const _ADAPTIVE_REPORT_POINT2_ATTRIBUTE_NAME As String = "reportPoint2"
    Private Const _ADAPTIVE_FLOWPATH2_ATTRIBUTE_NAME As String = "flowPath2"
    Private Const _ADAPTIVE_CONSTANT_ATTRIBUTE_NAME As String = "constantValue"
    Private Const _ADAPTIVE_OFFSET_ATTRIBUTE_NAME As String = "offset"
    Private Const _ADAPTIVE_OFFSET_VALUE_ATTRIBUTE_NAME As String = "offsetValue"
    Private Const _ADAPTIVE_USE_ADDITIONAL_CONDITION_ATTRIBUTE_NAME As String = "useAdditionalCondition"
    Private Const _ADAPTIVE_LOGICAL_OPERAND_ATTRIBUTE_NAME As String = "logicalOperand"
    Private Const _ADAPTIVE_ADDITIONAL_RESPONSE_TYPE1_ATTRIBUTE_NAME As String = "additionalResponseType1"
    Private Const _ADAPTIVE_ADDITIONAL_REPORT_POINT1_ATTRIBUTE_NAME As String = "additionalReportPoint1"
    Private Const _ADAPTIVE_ADDITIONAL_FLOWPATH1_ATTRIBUTE_NAME As String = "additionalFlowPath1"
    Private Const _ADAPTIVE_ADDITIONAL_COMPARISION_ATTRIBUTE_NAME As String = "additionalComparision"
    Private Const _ADAPTIVE_ADDITIONAL_RESPONSE_TYPE2_ATTRIBUTE_NAME As String = "additionalResponseType2"
    Private Const _ADAPTIVE_ADDITIONAL_REPORT_POINT2_ATTRIBUTE_NAME As String = "additionalReportPoint2"
    Private Const _ADAPTIVE_ADDITIONAL_FLOWPATH2_ATTRIBUTE_NAME As String = "additionalFlowPath2"
    Private Const _ADAPTIVE_ADDITIONAL_CONSTANT_ATTRIBUTE_NAME As String = "additionalConstantValue"
    Private Const _ADAPTIVE_ADDITIONAL_OFFSET_ATTRIBUTE_NAME As String = "additionalOffset"
    Private Const _ADAPTIVE_ADDITIONAL_OFFSET_VALUE_ATTRIBUTE_NAME As String = "additionalOffsetValue"
    Private Const _ADAPTIVE_THEN_TRUE_ATTRIBUTE_NAME As String = "thenTrue"
    Private Const _ADAPTIVE_THEN_FALSE_ATTRIBUTE_NAME As String = "thenFalse"
    Private Const _ADAPTIVE_THEN_TRUE_STABILIZATION_PERIOD_ATTRIBUTE_NAME As String = "thenTrueStabilizationPeriod"
    Private Const _ADAPTIVE_THEN_FALSE_STABILIZATION_PERIOD_ATTRIBUTE_NAME As String = "thenFalseStabilizationPeriod"
    Private Const _COMMAND_NAME As String = "Condition"
    ''' <summary>
    ''' Flow-path choice strings offered by GetCurrentFlowPathValues. GetFlowPathToEvaluate and
    ''' SetFlowPath compare the stored flow path fields against these exact strings, and the Multi
    ''' reference names are translated to "2-1", "3-1", "4-1" or "4-3" for the report point lookup.
    ''' </summary>
    Private Const _FLOW_PATH_REFERENCE As String = "Ref.Subtr"
    Private Const _FLOW_PATH_REFERENCE_21 As String = "reference 2-1"
    Private Const _FLOW_PATH_REFERENCE_31 As String = "reference 3-1"
    Private Const _FLOW_PATH_REFERENCE_41 As String = "reference 4-1"
    Private Const _FLOW_PATH_REFERENCE_43 As String = "reference 4-3"
    Private Const _FLOW_PATH_FIRST As String = "First"
    Private Const _FLOW_PATH_SECOND As String = "Second"
    ''' <summary>
    ''' Only choice in Single detection; GetFlowPathToEvaluate ignores it and reads the
    ''' DetectionSingle setting instead.
    ''' </summary>
    Private Const _FLOW_PATH_SINGLE As String = "-"
    Private Const _FLOW_PATH_1 As String = "1"
    Private Const _FLOW_PATH_2 As String = "2"
    Private Const _FLOW_PATH_3 As String = "3"
    Private Const _FLOW_PATH_4 As String = "4"

#End Region


#Region "  Data members  "

    ''' <summary>
    ''' Operands 1 and 2 of the primary comparison. The first side reads a report point; the second
    ''' side reads either a report point or, with ResponseType.constant, _constantValue.
    ''' </summary>
    Private _responseType1 As ResponseType
    Private _reportPointId1 As String
    ''' <summary>
    ''' Backs flowPath1 and holds one of the flow-path choice strings, not the key passed to the
    ''' report point lookup.
    ''' </summary>
    Private _flowPath As String
    Private _comparision1 As ComparisionType
    Private _responseType2 As ResponseType
    Private _reportPointId2 As String
    Private _flowPath2 As String
    ''' <summary>
    ''' _offset and _offsetValue are appended to the second operand only when that operand is not a
    ''' constant.
    ''' </summary>
    Private _offset As offsetType
    Private _offsetValue As Integer
    Private _constantValue As Integer

    ''' <summary>
    ''' The additional-condition fields mirror the primary ones. EvaluateCondition, Verify and
    ''' GetReferedReportPoints use them only while _useAdditionalCondition is True.
    ''' </summary>
    Private _useAdditionalCondition As Boolean
    Private _logicalOperand As logicalOperandType
    Private _additionalResponseType1 As ResponseType
    Private _additionalReportPointId1 As String
    Private _additionalFlowPath As String
    Private _additionalComparision1 As ComparisionType
    Private _additionalResponseType2 As ResponseType
    Private _additionalReportPointId2 As String
    Private _additionalFlowPath2 As String
    Private _additionalOffset As offsetType
    Private _additionalOffsetValue As Integer
    ''' <summary>
    ''' Stored copies of the then-actions. The setters derive them from the base class status after
    ''' calling ChangeConditionTrueStatus or ChangeConditionFalseStatus.
    ''' </summary>
    Private _thenTrueAction As thenStatementType
    Private _thenFalseAction As thenStatementType
    ''' <summary>
    ''' Both stay zero until Initialize sets them to 30 through the range-checked setters;
    ''' LoadConditon can overwrite them directly.
    ''' </summary>
    Private _trueStabilizationPeriod As Integer = 0
    Private _falseStabilizationPeriod As Integer = 0
    Private _additionalConstantValue As Integer

    ''' <summary>
    ''' Declared WithEvents so that DetectionChanged is handled by
    ''' _detectionAdapter_DetectionChanged. It is Nothing until Initialize runs, and every flow-path
    ''' method dereferences it.
    ''' </summary>
    Private WithEvents _detectionAdapter As DetectionAdapter

#End Region


#Region "Enumerations"

    ''' <summary>
    ''' Joins the primary and additional comparisons in the expression text as "and" or "or".
    ''' </summary>
    Public Enum logicalOperandType
        operatorAnd
        operatorOr
    End Enum

    Public Enum ComparisionType
        greaterThan
        lessThan
    End Enum

    ''' <summary>
    ''' minus appends "-" and plus appends "+" before the offset value; EvaluateCondition treats any
    ''' value other than minus as plus.
    ''' </summary>
    Public Enum offsetType
        minus
        plus
    End Enum

    ''' <summary>
    ''' constant is accepted only for the second operand of each comparison: the first-operand
    ''' setters ignore it and Verify reports it. SaveCondition writes enum values as numbers, so
    ''' reordering these members changes the meaning of saved files.
    ''' </summary>
    Public Enum ResponseType
        absoulte
        relative
        slope
        constant
    End Enum

    ''' <summary>
    ''' The then-action setters map each member to a commandType: commandSequence to
    ''' commandStructure, exitCycle to cycleEnd, exitMethod to methodEnd, and stabilizationPeriod to
    ''' extraStabilizationPeriod.
    ''' </summary>
    Public Enum thenStatementType
        commandSequence
        exitMethod
        exitCycle
        stabilizationPeriod
    End Enum

#End Region


#Region "  Events  "
    ''' <summary>
    ''' Each event is raised only by its property setter, and only when the stored value actually
    ''' changes. LoadConditon and SetFlowPath write the fields directly and raise nothing, except
    ''' the two then-action properties, which LoadConditon assigns through their setters.
    ''' </summary>
    Public Event responseType1Changed()
    Public Event reportPointId1Changed()
    Public Event flowPath1Changed()
    Public Event comparision1Changed()
    Public Event responseType2Changed()
    Public Event reportPointId2Changed()
    Public Event flowPath2Changed()
    Public Event offSetChanged()
    Public Event offSetValueChanged()
    Public Event constantValueChanged()
    'Additional condition
    Public Event useAdditionalConditionChanged()
    Public Event logicalOperandChanged()
    Public Event additionalResponseType1Changed()
    Public Event additionalReportPointId1Changed()
    Public Event additionalflowPath1Changed()
    Public Event additionalComparision1Changed()
    Public Event additionalResponseType2Changed()
    Public Event additionalReportPointId2Changed()
    Public Event additionalflowPath2Changed()
    Public Event additionalOffSetChanged()
    Public Event additionalOffSetValueChanged()
    Public Event additionalConstantValueChanged()
    Public Event thenTrueActionChanged()
    Public Event thenFalseActionChanged()
    Public Event trueStabilizationPeriodChanged()
    Public Event falseStabilizationPeriodChanged()

#End Region

#Region "Constructor"
    ''' <summary>
    ''' All setup happens in Initialize; until it runs, the detection adapter is Nothing and both
    ''' stabilization periods are 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"

    Public Overrides ReadOnly Property SpecificGuiName() As String
        Get
            Return "If condition = True"
        End Get
    End Property

    ''' <summary>
    ''' The setter ignores ResponseType.constant without raising or throwing, so edits through this
    ''' property keep the first operand on a report point. A constant can still arrive through
    ''' LoadConditon, and Verify reports it.
    ''' </summary>
    Public Property responseType1() As ResponseType
        Get
            Return _responseType1
        End Get
        Set(ByVal Value As ResponseType)
            If _responseType1 <> Value AndAlso Value <> ResponseType.constant Then
                _responseType1 = Value
                RaiseEvent responseType1Changed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds a report point id. EvaluateCondition converts it to a name through CycleReference, and
    ''' Verify compares it with the keys of the cycle's report point list.
    ''' </summary>
    Public Property reportPointId1() As String
        Get
            Return _reportPointId1
        End Get
        Set(ByVal Value As String)
            If _reportPointId1 <> Value Then
                _reportPointId1 = Value
                RaiseEvent reportPointId1Changed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backed by _flowPath. SetFlowPath may replace the value without raising flowPath1Changed when
    ''' the detection mode changes.
    ''' </summary>
    Public Property flowPath1() As String
        Get
            Return _flowPath
        End Get
        Set(ByVal Value As String)
            If _flowPath <> Value Then
                _flowPath = Value
                RaiseEvent flowPath1Changed()
            End If
        End Set
    End Property


    Public Property comparision1() As ComparisionType
        Get
            Return _comparision1
        End Get
        Set(ByVal Value As ComparisionType)
            If _comparision1 <> Value Then
                _comparision1 = Value
                RaiseEvent comparision1Changed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike responseType1, this accepts constant. EvaluateCondition then uses constantValue and
    ''' skips both the offset and the second report point.
    ''' </summary>
    Public Property responseType2() As ResponseType
        Get
            Return _responseType2
        End Get
        Set(ByVal Value As ResponseType)
            If _responseType2 <> Value Then
                _responseType2 = Value
                RaiseEvent responseType2Changed()
            End If
        End Set
    End Property

    Public Property reportPointId2() As String
        Get
            Return _reportPointId2
        End Get
        Set(ByVal Value As String)
            If _reportPointId2 <> Value Then
                _reportPointId2 = Value
                RaiseEvent reportPointId2Changed()
            End If
        End Set
    End Property

    ''' <summary>
    ''' EvaluateCondition resolves this only when responseType2 is not constant, but SaveCondition
    ''' stores it and SetFlowPath validates it in every case.
    ''' </summary>
    Public Property flowPath2() As String
        Get
            Return _flowPath2
        End Get
        Set(ByVal Value As String)
            If _flowPath2 <> Value Then
                _flowPath2 = Value
                RaiseEvent flowPath2Changed()
            End If
        End Set
    End Property

    Public Property offset() As offsetType
        Get
            Return _offset
        End Get
        Set(ByVal Value As offsetType)
            If _offset <> Value Then
                _offset = Value
                RaiseEvent offSetChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Appended after the second operand with the sign from offset, and only when responseType2 is
    ''' not constant. For example, offset plus with value 2 turns "12.5&gt;10" into "12.5&gt;10+2".
    ''' </summary>
    Public Property offsetValue() As Integer
        Get
            Return _offsetValue
        End Get
        Set(ByVal Value As Integer)
            If _offsetValue <> Value Then
                _offsetValue = Value
                RaiseEvent offSetValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used only when responseType2 is constant, as the right-hand side with no offset.
    ''' </summary>
    Public Property constantValue() As Integer
        Get
            Return _constantValue
        End Get
        Set(ByVal Value As Integer)
            If _constantValue <> Value Then
                _constantValue = Value
                RaiseEvent constantValueChanged()
            End If
        End Set
    End Property

#Region "Additional condition"

    ''' <summary>
    ''' Gates the third and fourth operands in EvaluateCondition, Verify, GetReferedReportPoints and
    ''' GetConditionCommandSpecificInformation. The additional fields keep their values while this
    ''' is switched off.
    ''' </summary>
    Public Property useAdditionalCondition() As Boolean
        Get
            Return _useAdditionalCondition
        End Get
        Set(ByVal Value As Boolean)
            If _useAdditionalCondition <> Value Then
                _useAdditionalCondition = Value
                RaiseEvent useAdditionalConditionChanged()
            End If
        End Set
    End Property

    Public Property logicalOperand() As logicalOperandType
        Get
            Return _logicalOperand
        End Get
        Set(ByVal Value As logicalOperandType)
            If _logicalOperand <> Value Then
                _logicalOperand = Value
                RaiseEvent logicalOperandChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as responseType1: a constant is silently ignored here.
    ''' </summary>
    Public Property additionalResponseType1() As ResponseType
        Get
            Return _additionalResponseType1
        End Get
        Set(ByVal Value As ResponseType)
            If _additionalResponseType1 <> Value AndAlso Value <> ResponseType.constant Then
                _additionalResponseType1 = Value
                RaiseEvent additionalResponseType1Changed()
            End If
        End Set
    End Property

    Public Property additionalReportPointId1() As String
        Get
            Return _additionalReportPointId1
        End Get
        Set(ByVal Value As String)
            If _additionalReportPointId1 <> Value Then
                _additionalReportPointId1 = Value
                RaiseEvent additionalReportPointId1Changed()
            End If
        End Set
    End Property

    Public Property additionalFlowPath1() As String
        Get
            Return _additionalFlowPath
        End Get
        Set(ByVal Value As String)
            If _additionalFlowPath <> Value Then
                _additionalFlowPath = Value
                RaiseEvent additionalflowPath1Changed()
            End If
        End Set
    End Property

    Public Property additionalcomparision1() As ComparisionType
        Get
            Return _additionalComparision1
        End Get
        Set(ByVal Value As ComparisionType)
            If _additionalComparision1 <> Value Then
                _additionalComparision1 = Value
                RaiseEvent additionalComparision1Changed()
            End If
        End Set
    End Property

    Public Property additionalResponseType2() As ResponseType
        Get
            Return _additionalResponseType2
        End Get
        Set(ByVal Value As ResponseType)
            If _additionalResponseType2 <> Value Then
                _additionalResponseType2 = Value
                RaiseEvent additionalResponseType2Changed()
            End If
        End Set
    End Property

    Public Property additionalReportPointId2() As String
        Get
            Return _additionalReportPointId2
        End Get
        Set(ByVal Value As String)
            If _additionalReportPointId2 <> Value Then
                _additionalReportPointId2 = Value
                RaiseEvent additionalReportPointId2Changed()
            End If
        End Set
    End Property

    Public Property additionalFlowPath2() As String
        Get
            Return _additionalFlowPath2
        End Get
        Set(ByVal Value As String)
            If _additionalFlowPath2 <> Value Then
                _additionalFlowPath2 = Value
                RaiseEvent additionalflowPath2Changed()
            End If
        End Set
    End Property

    Public Property additionalOffset() As offsetType
        Get
            Return _additionalOffset
        End Get
        Set(ByVal Value As offsetType)
            If _additionalOffset <> Value Then
                _additionalOffset = Value
                RaiseEvent additionalOffSetChanged()
            End If
        End Set
    End Property

    Public Property additionalOffsetValue() As Integer
        Get
            Return _additionalOffsetValue
        End Get
        Set(ByVal Value As Integer)
            If _additionalOffsetValue <> Value Then
                _additionalOffsetValue = Value
                RaiseEvent additionalOffSetValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Right-hand side of the additional comparison when additionalResponseType2 is constant; no
    ''' additional offset is applied in that case.
    ''' </summary>
    Public Property AdditionalConstantValue() As Integer
        Get
            Return _additionalConstantValue
        End Get
        Set(ByVal Value As Integer)
            If _additionalConstantValue <> Value Then
                _additionalConstantValue = Value
                RaiseEvent additionalConstantValueChanged()
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Accepts only values from 1 to 600, and only when the value differs from the current one, so
    ''' setting the current value again does nothing, even 0 before Initialize. For example, 600 is
    ''' stored, while 601 or 0 throws ModelException and leaves the old value in place.
    ''' </summary>
    Public Property trueStabilizationPeriod() As Integer
        Get
            Return _trueStabilizationPeriod
        End Get
        Set(ByVal Value As Integer)
            If _trueStabilizationPeriod <> Value Then
                If Value > 0 And Value < 601 Then
                    _trueStabilizationPeriod = Value
                    RaiseEvent trueStabilizationPeriodChanged()
                Else
                    Throw New ModelException("Stabilization period must be an integer from 1 to 600.")
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same 1 to 600 rule as trueStabilizationPeriod; the value feeds
    ''' GetMDLCodeFalseStabilizationPeriod.
    ''' </summary>
    Public Property falseStabilizationPeriod() As Integer
        Get
            Return _falseStabilizationPeriod
        End Get
        Set(ByVal Value As Integer)
            If _falseStabilizationPeriod <> Value Then
                If Value > 0 And Value < 601 Then
                    _falseStabilizationPeriod = Value
                    RaiseEvent falseStabilizationPeriodChanged()
                Else
                    Throw New ModelException("Stabilization period must be an integer from 1 to 600.")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The action is first pushed to the base class as a commandType, then _thenTrueAction is
    ''' re-read from conditionTrueStatus, so the stored action follows whatever status the base
    ''' class actually holds. If that status matches none of the four, the old action stays, but the
    ''' cycle is still notified and the event is still raised.
    ''' </summary>
    Public Property thenTrueAction() As thenStatementType
        Get
            Return _thenTrueAction
        End Get
        Set(ByVal Value As thenStatementType)
            If _thenTrueAction <> Value Then
                Select Case Value
                    Case thenStatementType.commandSequence
                        Me.ChangeConditionTrueStatus(commandType.commandStructure)
                    Case thenStatementType.exitCycle
                        Me.ChangeConditionTrueStatus(commandType.cycleEnd)
                    Case thenStatementType.exitMethod
                        Me.ChangeConditionTrueStatus(commandType.methodEnd)
                    Case thenStatementType.stabilizationPeriod
                        Me.ChangeConditionTrueStatus(commandType.extraStabilizationPeriod)
                End Select
                ' Reading the status back, instead of assigning Value, keeps _thenTrueAction
                ' consistent with conditionTrueStatus.
                If Me.conditionTrueStatus = commandType.commandStructure Then
                    _thenTrueAction = thenStatementType.commandSequence
                ElseIf Me.conditionTrueStatus = commandType.cycleEnd Then
                    _thenTrueAction = thenStatementType.exitCycle
                ElseIf Me.conditionTrueStatus = commandType.methodEnd Then
                    _thenTrueAction = thenStatementType.exitMethod
                ElseIf Me.conditionTrueStatus = commandType.extraStabilizationPeriod Then
                    _thenTrueAction = thenStatementType.stabilizationPeriod
                End If
                ' Tells the owning cycle that this command changed, so CycleReference must already
                ' be set whenever the action changes, including during LoadConditon.
                Me.CycleReference.CommandUpdated(Me.Id)
                RaiseEvent thenTrueActionChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors thenTrueAction for the false branch, going through ChangeConditionFalseStatus and
    ''' conditionFalseStatus.
    ''' </summary>
    Public Property thenFalseAction() As thenStatementType
        Get
            Return _thenFalseAction
        End Get
        Set(ByVal Value As thenStatementType)
            If _thenFalseAction <> Value Then
                Select Case Value
                    Case thenStatementType.commandSequence
                        Me.ChangeConditionFalseStatus(commandType.commandStructure)
                    Case thenStatementType.exitCycle
                        Me.ChangeConditionFalseStatus(commandType.cycleEnd)
                    Case thenStatementType.exitMethod
                        Me.ChangeConditionFalseStatus(commandType.methodEnd)
                    Case thenStatementType.stabilizationPeriod
                        Me.ChangeConditionFalseStatus(commandType.extraStabilizationPeriod)
                End Select
                If Me.conditionFalseStatus = commandType.commandStructure Then
                    _thenFalseAction = thenStatementType.commandSequence
                ElseIf Me.conditionFalseStatus = commandType.cycleEnd Then
                    _thenFalseAction = thenStatementType.exitCycle
                ElseIf Me.conditionFalseStatus = commandType.methodEnd Then
                    _thenFalseAction = thenStatementType.exitMethod
                ElseIf Me.conditionFalseStatus = commandType.extraStabilizationPeriod Then
                    _thenFalseAction = thenStatementType.stabilizationPeriod
                End If
                Me.CycleReference.CommandUpdated(Me.Id)
                RaiseEvent thenFalseActionChanged()
            End If
        End Set
    End Property

#End Region


#Region "  Methods  "

    ''' <summary>
    ''' Show the Control and set the focus to the control
    ''' </summary>
    ''' <param name="parentControl">Control to display this control</param>
    Public Overrides Sub ShowCommand(ByVal parentControl As System.Windows.Forms.Control)
        ' Builds a new control bound to this instance on every call and attaches it to
        ' parentControl before showing it.
        Dim conditionUserControl As New Solrato.S200.MethodRun.CommandCondition.ConditionControl(Me)
        conditionUserControl.Parent = parentControl
        conditionUserControl.Show()
    End Sub

    ''' <summary>
    ''' Order matters here. The base initialization runs first, then the detection adapter is
    ''' fetched, because SetFlowPath reads the adapter. Assigning the WithEvents field also starts
    ''' the handling of DetectionChanged.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal id As String)
        MyBase.Initialize(id)
        Me.Name = _COMMAND_NAME
        _detectionAdapter = MethodManager.Instance.GetDetectionAdapter()
        ' Goes through the setter, so 30 is range-checked and trueStabilizationPeriodChanged is
        ' raised whenever the current value differs.
        Me.trueStabilizationPeriod = 30
        Me.falseStabilizationPeriod = 30
        ' Replaces any stored flow path that is not valid for the current detection mode with that
        ' mode's default.
        SetFlowPath()
    End Sub

    ''' <summary>
    ''' Resolves up to four report points for currentCycle, builds an expression such as
    ''' "12.5&gt;10+2 and 3.1&lt;4-1" and evaluates it. It returns missingReportPoint as soon as a
    ''' needed report point is not available, and throws when a relative operand has no valid
    ''' relative response. Otherwise it returns conditionTrue or conditionFalse after writing the
    ''' formatted values to the event log.
    ''' </summary>
    Public Overrides Function EvaluateCondition(ByVal currentCycle As Integer) As ConditionCommand.evaluationStatus
        ' rrpSecond and rrpFourth stay Nothing when their side is a constant; the later branches
        ' do not read them in that case.
        Dim rrpFirst As ResultReportPoint = Nothing
        Dim rrpSecond As ResultReportPoint = Nothing
        Dim rrpThird As ResultReportPoint = Nothing
        Dim rrpFourth As ResultReportPoint = Nothing
        ' evaluationString feeds the evaluator and uses CStr formatting. valueStr holds the same
        ' values formatted with the invariant culture for the event log.
        Dim evaluationString As New StringBuilder
        Dim logMessage As String
        Dim result As Boolean
        Dim uncalculated As String
        Dim valueStr As String = ""
        ' Filled only when responseType2 is constant; otherwise it stays 0 and is not used.
        Dim constValue As Integer
        Dim currentCycleString As String = CStr(currentCycle)

        ' The stored flow path is a choice string, so GetFlowPathToEvaluate converts it to the key
        ' GetResultReportPoint expects, and the report point id is converted to its name.
        Dim flowPathToEvaluate As String = GetFlowPathToEvaluate(_flowPath)
        Dim reportPointToEvaluate As String = Me.CycleReference.GetReportPointName(_reportPointId1)
        rrpFirst = MethodManager.Instance.GetResultReportPoint(reportPointToEvaluate, currentCycleString, flowPathToEvaluate)

        ' The early return skips every remaining lookup and the expression, so the caller sees
        ' only missingReportPoint.
        If rrpFirst Is Nothing Then 'If report point is not evaluated yet.
            Return ConditionCommand.evaluationStatus.missingReportPoint
        End If

        ' A relative response is usable only when the report point flags it as valid. The error is
        ' written through MethodManager and then thrown, so evaluation stops here.
        If Me.responseType1 = ResponseType.relative And Not rrpFirst.isRelativeResponeValid Then
            MethodManager.Instance.WriteErrorMessage("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                                     "but that report point does not have a valid relative response.")
            Throw New Exception("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                "but that report point does not have a valid relative response.")
        End If

        ' Logs all four values of the report point, whichever response type the condition uses.
        logMessage = "First result report point. Id " + rrpFirst.id + " Absolute Response: " + CStr(rrpFirst.absoluteResponse)
        logMessage += " Relative response: " + CStr(rrpFirst.relativeResponse)
        logMessage += " Slope: " + CStr(rrpFirst.slope) + "Quality: " + CStr(rrpFirst.quality)
        Me.AddToLog(logMessage, BaseCommand.logType.commandInfo)

        ' When the second operand is a constant, no report point is fetched and the constant is
        ' copied to constValue instead.
        If Me.responseType2 <> ResponseType.constant Then
            flowPathToEvaluate = GetFlowPathToEvaluate(_flowPath2)
            reportPointToEvaluate = Me.CycleReference.GetReportPointName(_reportPointId2)
            rrpSecond = MethodManager.Instance.GetResultReportPoint(reportPointToEvaluate, currentCycleString, flowPathToEvaluate)

            If rrpSecond Is Nothing Then 'If report point is not evaluated yet.
                Return ConditionCommand.evaluationStatus.missingReportPoint
            End If

            If Me.responseType2 = ResponseType.relative And Not rrpSecond.isRelativeResponeValid Then
                MethodManager.Instance.WriteErrorMessage("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                                         "but that report point does not have a valid relative response.")
                Throw New Exception("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                    "but that report point does not have a valid relative response.")
            End If

            logMessage = "Second result report point. Id " + rrpSecond.id + " Absolute Response: " + CStr(rrpSecond.absoluteResponse)
            logMessage += " Relative response: " + CStr(rrpSecond.relativeResponse)
            logMessage += " Slope: " + CStr(rrpSecond.slope) + "Quality: " + CStr(rrpSecond.quality)
            Me.AddToLog(logMessage, BaseCommand.logType.commandInfo)
        Else
            constValue = Me.constantValue 'for using the constant value in the expression evaluator
        End If

        ' The third report point is always fetched for the additional condition, since its first
        ' operand cannot be set to a constant through the setter. The fourth is fetched only when
        ' additionalResponseType2 is not constant.
        If _useAdditionalCondition Then
            flowPathToEvaluate = GetFlowPathToEvaluate(_additionalFlowPath)
            reportPointToEvaluate = Me.CycleReference.GetReportPointName(_additionalReportPointId1)
            rrpThird = MethodManager.Instance.GetResultReportPoint(reportPointToEvaluate, currentCycleString, flowPathToEvaluate)

            If rrpThird Is Nothing Then 'If report point is not evaluated yet.
                Return ConditionCommand.evaluationStatus.missingReportPoint
            End If

            If Me.additionalResponseType1 = ResponseType.relative And Not rrpThird.isRelativeResponeValid Then
                MethodManager.Instance.WriteErrorMessage("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                                         "but that report point does not have a valid relative response.")
                Throw New Exception("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                    "but that report point does not have a valid relative response.")
            End If

            logMessage = "Third result report point. Id " + rrpThird.id + " Absolute Response: " + CStr(rrpThird.absoluteResponse)
            logMessage += " Relative response: " + CStr(rrpThird.relativeResponse)
            logMessage += " Slope: " + CStr(rrpThird.slope) + "Quality: " + CStr(rrpThird.quality)
            Me.AddToLog(logMessage, BaseCommand.logType.commandInfo)

            If Me.additionalResponseType2 <> ResponseType.constant Then
                flowPathToEvaluate = GetFlowPathToEvaluate(_additionalFlowPath2)
                reportPointToEvaluate = Me.CycleReference.GetReportPointName(_additionalReportPointId2)
                rrpFourth = MethodManager.Instance.GetResultReportPoint(reportPointToEvaluate, currentCycleString, flowPathToEvaluate)

                If rrpFourth Is Nothing Then 'If report point is not evaluated yet.
                    Return ConditionCommand.evaluationStatus.missingReportPoint
                End If

                If Me.additionalResponseType2 = ResponseType.relative And Not rrpFourth.isRelativeResponeValid Then
                    MethodManager.Instance.WriteErrorMessage("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                                             "but that report point does not have a valid relative response.")
                    Throw New Exception("The condition could not be evaluated, because it is evaluated to a report point with relative response" + Environment.NewLine + _
                                        "but that report point does not have a valid relative response.")
                End If

                logMessage = "Fourth result report point. Id " + rrpFourth.id + " Absolute Response: " + CStr(rrpFourth.absoluteResponse)
                logMessage += " Relative response: " + CStr(rrpFourth.relativeResponse)
                logMessage += " Slope: " + CStr(rrpFourth.slope) + "Quality: " + CStr(rrpFourth.quality)
                Me.AddToLog(logMessage, BaseCommand.logType.commandInfo)
            End If
        End If

        'Evaluating the conditon
        If _responseType1 = ResponseType.absoulte Then
            ' In valueStr, absolute and relative values get one decimal and slope gets two. For
            ' example, an absolute 12.5 becomes "12.5" and a slope of 0.123 becomes "0.12".
            evaluationString.Append(CStr(rrpFirst.absoluteResponse))
            valueStr = rrpFirst.absoluteResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf _responseType1 = ResponseType.relative Then
            evaluationString.Append(CStr(rrpFirst.relativeResponse))
            valueStr = rrpFirst.relativeResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf _responseType1 = ResponseType.slope Then
            evaluationString.Append(CStr(rrpFirst.slope))
            valueStr = rrpFirst.slope.ToString("0.00", System.Globalization.NumberFormatInfo.InvariantInfo)
        End If

        ' comparision1 contributes only ">" or "<".
        If _comparision1 = ComparisionType.greaterThan Then
            evaluationString.Append(">")
            valueStr += ">"
        ElseIf _comparision1 = ComparisionType.lessThan Then
            evaluationString.Append("<")
            valueStr += "<"
        End If

        ' When _responseType2 is constant, rrpSecond is Nothing and only constValue is appended;
        ' for example, constant 50 gives "12.5>50".
        If _responseType2 = ResponseType.absoulte Then
            evaluationString.Append(CStr(rrpSecond.absoluteResponse))
            valueStr += rrpSecond.absoluteResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf _responseType2 = ResponseType.relative Then
            evaluationString.Append(CStr(rrpSecond.relativeResponse))
            valueStr += rrpSecond.relativeResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf _responseType2 = ResponseType.slope Then
            evaluationString.Append(CStr(rrpSecond.slope))
            valueStr += rrpSecond.slope.ToString("0.00", System.Globalization.NumberFormatInfo.InvariantInfo)
        ElseIf _responseType2 = ResponseType.constant Then
            ' The constant is an Integer, so valueStr shows it without decimals, e.g. "50".
            evaluationString.Append(CStr(constValue))
            valueStr += constValue.ToString()
        End If

        ' The offset applies only to a report point operand. With offset minus and value 3,
        ' "12.5>10" becomes "12.5>10-3".
        If Me.responseType2 <> ResponseType.constant Then
            If _offset = offsetType.minus Then
                evaluationString.Append("-")
                valueStr += "-"
            Else
                evaluationString.Append("+")
                valueStr += "+"
            End If
            ' Append with an Integer writes the offset in plain integer form, and an offset of 0
            ' still appears, e.g. "10+0".
            evaluationString.Append(_offsetValue)
            valueStr += _offsetValue.ToString()
        End If

        ' The operator word is surrounded by spaces in both strings, giving for example "12.5>10+2
        ' and 3.1<4-1".
        If _useAdditionalCondition Then
            evaluationString.Append(" ")
            ' Any value other than operatorAnd is written as "or".
            If Me._logicalOperand = logicalOperandType.operatorAnd Then
                evaluationString.Append("and")
                valueStr += " and "
            Else
                evaluationString.Append("or")
                valueStr += " or "
            End If
            evaluationString.Append(" ")
            ' The third operand is formatted like the first: one decimal for responses and two for
            ' slope in valueStr.
            If Me._additionalResponseType1 = ResponseType.absoulte Then
                evaluationString.Append(CStr(rrpThird.absoluteResponse))
                valueStr += rrpThird.absoluteResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
            ElseIf Me._additionalResponseType1 = ResponseType.relative Then
                evaluationString.Append(CStr(rrpThird.relativeResponse))
                valueStr += rrpThird.relativeResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
            ElseIf Me._additionalResponseType1 = ResponseType.slope Then
                evaluationString.Append(CStr(rrpThird.slope))
                valueStr += rrpThird.slope.ToString("0.00", System.Globalization.NumberFormatInfo.InvariantInfo)
            End If
            If _additionalComparision1 = ComparisionType.greaterThan Then
                evaluationString.Append(">")
                valueStr += ">"
            ElseIf _additionalComparision1 = ComparisionType.lessThan Then
                evaluationString.Append("<")
                valueStr += "<"
            End If
            If _additionalResponseType2 = ResponseType.absoulte Then
                evaluationString.Append(CStr(rrpFourth.absoluteResponse))
                valueStr += rrpFourth.absoluteResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
            ElseIf _additionalResponseType2 = ResponseType.relative Then
                evaluationString.Append(CStr(rrpFourth.relativeResponse))
                valueStr += rrpFourth.relativeResponse.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
            ElseIf _additionalResponseType2 = ResponseType.slope Then
                evaluationString.Append(CStr(rrpFourth.slope))
                valueStr += rrpFourth.slope.ToString("0.00", System.Globalization.NumberFormatInfo.InvariantInfo)
            ElseIf _additionalResponseType2 = ResponseType.constant Then
                evaluationString.Append(CStr(AdditionalConstantValue))
                ' Unlike the primary constant, the additional constant is formatted with "0.0" in
                ' valueStr, so 50 is logged as "50.0" while the evaluator text gets "50".
                valueStr += AdditionalConstantValue.ToString("0.0", System.Globalization.NumberFormatInfo.InvariantInfo)
            End If
            ' The additional offset follows the same rule as the primary one and is skipped for a
            ' constant.
            If Me.additionalResponseType2 <> ResponseType.constant Then
                If _additionalOffset = offsetType.minus Then
                    evaluationString.Append("-")
                    valueStr += "-"
                Else
                    evaluationString.Append("+")
                    valueStr += "+"
                End If
                evaluationString.Append(_additionalOffsetValue)
                valueStr += _additionalOffsetValue.ToString()
            End If
        End If

        ' The raw expression is logged before the comma replacement.
        logMessage = evaluationString.ToString()
        Me.AddToLog(logMessage, BaseCommand.logType.commandInfo)
        Try
            ' CStr follows the current culture and may emit a decimal comma, e.g. "12,5>10";
            ' replacing every comma with a dot gives "12.5>10" for the evaluator.
            uncalculated = evaluationString.ToString.Replace(",", ".")
            ' A new evaluator is created on each call. Any exception is logged as a command error
            ' and rethrown with Throw, which keeps the original stack trace.
            Dim expEvaluator As New ExpressionEvaluator()
            result = expEvaluator.EvaluateBoolean(uncalculated)
        Catch ex As Exception
            Me.AddToLog("Expression Evaluator: " + ex.Message, BaseCommand.logType.commandError)
            Throw
        End Try
        ' The event-log line starts with a marker that differs between true and false, followed by
        ' valueStr.
        If result = True Then
            MethodManager.Instance.WriteToEventLog("l1;x" + valueStr)
            Return ConditionCommand.evaluationStatus.conditionTrue
        Else
            MethodManager.Instance.WriteToEventLog("l0;x" + valueStr)
            Return ConditionCommand.evaluationStatus.conditionFalse
        End If
    End Function

    ''' <summary>
    ''' Choices for the first operand of each comparison. Constant is left out to match the setters
    ''' that reject it, and each display text maps to its enum value.
    ''' </summary>
    Public Function GetResponseTypes() As KeyValueList
        Dim list As New KeyValueList
        list.Add("Absolute Response", ResponseType.absoulte)
        list.Add("Relative Response", ResponseType.relative)
        list.Add("Slope", ResponseType.slope)
        Return list
    End Function

    ''' <summary>
    ''' Choices for the second operand, with Constant included.
    ''' </summary>
    Public Function GetResponseAndConstantTypes() As KeyValueList
        Dim list As New KeyValueList
        list.Add("Absolute Response", ResponseType.absoulte)
        list.Add("Relative Response", ResponseType.relative)
        list.Add("Slope", ResponseType.slope)
        list.Add("Constant", ResponseType.constant)
        Return list
    End Function

    ''' <summary>
    ''' The choices depend on the "Detection" setting. Single offers only "-"; Dual offers First,
    ''' Second and the reference subtraction; Multi offers paths 1 to 4 plus four reference pairs.
    ''' Any other setting value returns an empty list. GetFlowPathToEvaluate and SetFlowPath
    ''' compare against the same _FLOW_PATH constants.
    ''' </summary>
    Friend Function GetCurrentFlowPathValues() As ArrayList
        Dim valueList As New ArrayList
        Dim detectionSetting As DataClassifierBase

        ' Compares the Detection setting's text exactly and case-sensitively; a value such as
        ' "single" matches no branch and yields an empty list.
        detectionSetting = _detectionAdapter.GetDetectionValue("Detection")
        If (detectionSetting.Value.ToString().Equals("Single")) Then
            valueList.Add(_FLOW_PATH_SINGLE)
        ElseIf (detectionSetting.Value.ToString().Equals("Dual")) Then
            valueList.Add(_FLOW_PATH_FIRST)
            valueList.Add(_FLOW_PATH_SECOND)
            valueList.Add(_FLOW_PATH_REFERENCE)
        ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
            valueList.Add(_FLOW_PATH_1)
            valueList.Add(_FLOW_PATH_2)
            valueList.Add(_FLOW_PATH_3)
            valueList.Add(_FLOW_PATH_4)
            valueList.Add(_FLOW_PATH_REFERENCE_21)
            valueList.Add(_FLOW_PATH_REFERENCE_31)
            valueList.Add(_FLOW_PATH_REFERENCE_41)
            valueList.Add(_FLOW_PATH_REFERENCE_43)
        End If

        Return valueList
    End Function

    ''' <summary>
    ''' Less Than is listed before Greater Than even though the enum declares greaterThan first; the
    ''' selected enum value is what gets stored, not the list position.
    ''' </summary>
    Public Function GetComparisions() As KeyValueList
        Dim list As New KeyValueList
        list.Add("Less Than", ComparisionType.lessThan)
        list.Add("Greater Than", ComparisionType.greaterThan)
        Return list
    End Function

    ''' <summary>
    ''' "+" is listed first although the enum declares minus first; the enum value is what gets
    ''' stored.
    ''' </summary>
    Public Function GetOffsets() As KeyValueList
        Dim list As New KeyValueList
        list.Add("+", offsetType.plus)
        list.Add("-", offsetType.minus)
        Return list
    End Function

    ''' <summary>
    ''' The display order follows the enum declaration order.
    ''' </summary>
    Public Function GetThenValues() As KeyValueList
        Dim list As New KeyValueList
        list.Add("Command Sequence", thenStatementType.commandSequence)
        list.Add("Exit cycle", thenStatementType.exitCycle)
        list.Add("Exit Method", thenStatementType.exitMethod)
        list.Add("Stabilization period", thenStatementType.stabilizationPeriod)

        Return list
    End Function

#Region "Additional condition"

    Public Function GetLogicalOperands() As KeyValueList
        Dim list As New KeyValueList
        list.Add("AND", logicalOperandType.operatorAnd)
        list.Add("OR", logicalOperandType.operatorOr)
        Return list
    End Function

#End Region

    ''' <summary>
    ''' Report points as the owning cycle lists them for this command's id; Verify reads the same
    ''' list.
    ''' </summary>
    Public Function GetReportPoints() As KeyValueList
        Return Me.CycleReference.GetReportPointsNames(Me.Id)
    End Function

    ''' <summary>
    ''' Returns ids in operand order 1 to 4, leaving out constant sides and, when it is off, the
    ''' whole additional condition. The same id can appear more than once.
    ''' </summary>
    Public Overrides Function GetReferedReportPoints() As System.Collections.ArrayList
        Dim referedReportPoints As New ArrayList
        referedReportPoints.Add(Me.reportPointId1)
        If Me.responseType2 <> ResponseType.constant Then
            referedReportPoints.Add(Me.reportPointId2)
        End If
        If Me.useAdditionalCondition Then
            referedReportPoints.Add(Me.additionalReportPointId1)
            If Me.additionalResponseType2 <> ResponseType.constant Then
                referedReportPoints.Add(Me.additionalReportPointId2)
            End If
        End If
        Return referedReportPoints
    End Function

    ''' <summary>
    ''' Writes one child element per setting under node, in a fixed order, and saves every field
    ''' even when unused. Enums go through CType to String, which gives their numeric value; for
    ''' example, ResponseType.slope becomes "2".
    ''' </summary>
    Public Overrides Sub SaveCondition(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)
        Dim attribute As System.Xml.XmlElement
        Dim nodeCondition As Xml.XmlNode = node

        attribute = method.CreateElement(_ADAPTIVE_RESPONSE_TYPE1_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_responseType1, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_REPORT_POINT1_ATTRIBUTE_NAME)
        attribute.InnerText = _reportPointId1
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_FLOWPATH1_ATTRIBUTE_NAME)
        attribute.InnerText = _flowPath
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_COMPARISION1_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_comparision1, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_RESPONSE_TYPE2_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_responseType2, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_REPORT_POINT2_ATTRIBUTE_NAME)
        attribute.InnerText = _reportPointId2
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_FLOWPATH2_ATTRIBUTE_NAME)
        attribute.InnerText = _flowPath2
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_CONSTANT_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_constantValue, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_OFFSET_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_offset, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_OFFSET_VALUE_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_offsetValue, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_USE_ADDITIONAL_CONDITION_ATTRIBUTE_NAME)
        ' CType(True, Integer) is -1 in Visual Basic, so an enabled additional condition is saved
        ' as "-1" and a disabled one as "0". LoadConditon converts any non-zero integer back to
        ' True.
        attribute.InnerText = CType(_useAdditionalCondition, Integer)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_LOGICAL_OPERAND_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_logicalOperand, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_RESPONSE_TYPE1_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalResponseType1, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_REPORT_POINT1_ATTRIBUTE_NAME)
        attribute.InnerText = _additionalReportPointId1
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_FLOWPATH1_ATTRIBUTE_NAME)
        attribute.InnerText = _additionalFlowPath
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_COMPARISION_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalComparision1, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_RESPONSE_TYPE2_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalResponseType2, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_REPORT_POINT2_ATTRIBUTE_NAME)
        attribute.InnerText = _additionalReportPointId2
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_FLOWPATH2_ATTRIBUTE_NAME)
        attribute.InnerText = _additionalFlowPath2
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_CONSTANT_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalConstantValue, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_OFFSET_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalOffset, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_ADDITIONAL_OFFSET_VALUE_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_additionalOffsetValue, String)
        nodeCondition.AppendChild(attribute)

        attribute = method.CreateElement(_ADAPTIVE_THEN_TRUE_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_thenTrueAction, String)
        nodeCondition.AppendChild(attribute)
        'save the value for thenTrueAction
        If _thenTrueAction = thenStatementType.stabilizationPeriod Then
            attribute = method.CreateElement(_ADAPTIVE_THEN_TRUE_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            attribute.InnerText = _trueStabilizationPeriod.ToString()
            nodeCondition.AppendChild(attribute)
        End If

        attribute = method.CreateElement(_ADAPTIVE_THEN_FALSE_ATTRIBUTE_NAME)
        attribute.InnerText = CType(_thenFalseAction, String)
        nodeCondition.AppendChild(attribute)
        'save the value for thenFalseAction
        If _thenFalseAction = thenStatementType.stabilizationPeriod Then
            attribute = method.CreateElement(_ADAPTIVE_THEN_FALSE_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            attribute.InnerText = _falseStabilizationPeriod.ToString()
            nodeCondition.AppendChild(attribute)
        End If

    End Sub
    '''<summary>
    ''' Loads the condition settings
    '''</summary>
    '''<param name="commandVersion">Version of the command</param>
    '''<param name="node">Node containing the condition settings</param>
    '''<param name="methodRunVersion">Version number</param>
    Public Overrides Sub LoadConditon(ByVal commandVersion As String, ByVal node As System.Xml.XmlNode, ByVal methodRunVersion As String)
        ' Every element except the two stabilization periods must be present: SelectSingleNode
        ' returns Nothing for a missing name, and reading InnerText then throws
        ' NullReferenceException.
        Dim attribute As xml.XmlNode
        ' Enum elements are converted from their numeric text, matching the form SaveCondition
        ' writes; non-numeric text throws InvalidCastException.
        attribute = node.SelectSingleNode(_ADAPTIVE_RESPONSE_TYPE1_ATTRIBUTE_NAME)
        ' Fields are written directly, so no change events are raised and the responseType1
        ' setter's constant rule does not apply.
        _responseType1 = CType(attribute.InnerText, ResponseType)

        attribute = node.SelectSingleNode(_ADAPTIVE_REPORT_POINT1_ATTRIBUTE_NAME)
        _reportPointId1 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_FLOWPATH1_ATTRIBUTE_NAME)
        _flowPath = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_COMPARISION1_ATTRIBUTE_NAME)
        _comparision1 = CType(attribute.InnerText, ComparisionType)

        attribute = node.SelectSingleNode(_ADAPTIVE_RESPONSE_TYPE2_ATTRIBUTE_NAME)
        _responseType2 = CType(attribute.InnerText, ResponseType)

        attribute = node.SelectSingleNode(_ADAPTIVE_REPORT_POINT2_ATTRIBUTE_NAME)
        _reportPointId2 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_FLOWPATH2_ATTRIBUTE_NAME)
        _flowPath2 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_CONSTANT_ATTRIBUTE_NAME)
        ' Integer settings are converted with CType from text; an empty or non-numeric element
        ' throws InvalidCastException.
        _constantValue = CType(attribute.InnerText, Integer)

        attribute = node.SelectSingleNode(_ADAPTIVE_OFFSET_ATTRIBUTE_NAME)
        _offset = CType(attribute.InnerText, offsetType)

        attribute = node.SelectSingleNode(_ADAPTIVE_OFFSET_VALUE_ATTRIBUTE_NAME)
        _offsetValue = CType(attribute.InnerText, Integer)

        attribute = node.SelectSingleNode(_ADAPTIVE_USE_ADDITIONAL_CONDITION_ATTRIBUTE_NAME)
        ' "-1" or any other non-zero integer becomes True, and "0" becomes False.
        _useAdditionalCondition = CType(attribute.InnerText, Integer)

        attribute = node.SelectSingleNode(_ADAPTIVE_LOGICAL_OPERAND_ATTRIBUTE_NAME)
        _logicalOperand = CType(attribute.InnerText, logicalOperandType)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_RESPONSE_TYPE1_ATTRIBUTE_NAME)
        _additionalResponseType1 = CType(attribute.InnerText, ResponseType)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_REPORT_POINT1_ATTRIBUTE_NAME)
        _additionalReportPointId1 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_FLOWPATH1_ATTRIBUTE_NAME)
        _additionalFlowPath = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_COMPARISION_ATTRIBUTE_NAME)
        _additionalComparision1 = CType(attribute.InnerText, ComparisionType)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_RESPONSE_TYPE2_ATTRIBUTE_NAME)
        _additionalResponseType2 = CType(attribute.InnerText, ResponseType)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_REPORT_POINT2_ATTRIBUTE_NAME)
        _additionalReportPointId2 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_FLOWPATH2_ATTRIBUTE_NAME)
        _additionalFlowPath2 = attribute.InnerText

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_CONSTANT_ATTRIBUTE_NAME)
        _additionalConstantValue = CType(attribute.InnerText, Integer)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_OFFSET_ATTRIBUTE_NAME)
        _additionalOffset = CType(attribute.InnerText, offsetType)

        attribute = node.SelectSingleNode(_ADAPTIVE_ADDITIONAL_OFFSET_VALUE_ATTRIBUTE_NAME)
        _additionalOffsetValue = CType(attribute.InnerText, Integer)

        attribute = node.SelectSingleNode(_ADAPTIVE_THEN_TRUE_ATTRIBUTE_NAME)
        ' Unlike the other settings, this goes through the property, so the base class status is
        ' updated and the cycle is notified. If the saved action equals the current one, which for
        ' a new command is commandSequence, the setter does nothing.
        thenTrueAction = CType(attribute.InnerText, thenStatementType)
        'get the value for thenTrueAction
        If thenTrueAction = thenStatementType.stabilizationPeriod Then
            attribute = node.SelectSingleNode(_ADAPTIVE_THEN_TRUE_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If Not attribute Is Nothing Then
                ' Assigned straight to the field without the 1 to 600 check. When the element is
                ' absent, the current value stays, e.g. 30 if Initialize already ran.
                _trueStabilizationPeriod = CType(attribute.InnerText, Integer)
            End If
        End If

        attribute = node.SelectSingleNode(_ADAPTIVE_THEN_FALSE_ATTRIBUTE_NAME)
        thenFalseAction = CType(attribute.InnerText, thenStatementType)
        'get the value for thenFalseAction
        If thenFalseAction = thenStatementType.stabilizationPeriod Then
            attribute = node.SelectSingleNode(_ADAPTIVE_THEN_FALSE_STABILIZATION_PERIOD_ATTRIBUTE_NAME)
            If Not attribute Is Nothing Then
                ' As in the true branch, the saved text is not range-checked here.
                _falseStabilizationPeriod = CType(attribute.InnerText, Integer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Produces a wait line such as "Wait -b 30" for the default period; the &amp; operator
    ''' converts the integer to text.
    ''' </summary>
    Public Overrides Function GetMDLCodeTrueStabilizationPeriod() As String
        Return "Wait -b " & _trueStabilizationPeriod
    End Function

    Public Overrides Function GetMDLCodeFalseStabilizationPeriod() As String
        ' Same format as the true-branch code, using the false-branch period.
        Return "Wait -b " & _falseStabilizationPeriod
    End Function


    ''' <summary>
    ''' Returns the flow path choice strings in operand order. Both primary paths are always
    ''' included, even when the second operand is a constant, and the additional pair only when the
    ''' additional condition is on.
    ''' </summary>
    Public Overrides Function GetConditionCommandSpecificInformation() As Object
        Dim flowPaths As New ArrayList
        flowPaths.Add(_flowPath)
        flowPaths.Add(_flowPath2)
        If useAdditionalCondition Then
            flowPaths.Add(_additionalFlowPath)
            flowPaths.Add(_additionalFlowPath2)
        End If

        Return flowPaths
    End Function

    ''' <summary>
    ''' Returns a collection holding a single empty string, not an empty collection.
    ''' </summary>
    Public Overrides Function GetCommandDetails() As System.Collections.Specialized.StringCollection
        Dim message As New StringCollection()
        message.Add("")
        Return message
    End Function


#End Region

    ''' <summary>
    ''' Checks each of the four flow path fields separately. A value missing from the current choice
    ''' list, Nothing included, is replaced by the mode's default: "-" for Single, the reference
    ''' subtraction for Dual, and "reference 2-1" for Multi. With an unrecognised mode the list is
    ''' empty and every check fails, but no branch matches, so the fields stay unchanged.
    ''' </summary>
    Private Sub SetFlowPath()
        If GetCurrentFlowPathValues().Contains(_flowPath) = False Then
            Dim detectionSetting As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If (detectionSetting.Value.ToString().Equals("Single")) Then
                _flowPath = _FLOW_PATH_SINGLE
            ElseIf (detectionSetting.Value.ToString().Equals("Dual")) Then
                _flowPath = _FLOW_PATH_REFERENCE
            ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
                _flowPath = _FLOW_PATH_REFERENCE_21
            End If
        End If
        If GetCurrentFlowPathValues().Contains(_flowPath2) = False Then
            Dim detectionSetting As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If (detectionSetting.Value.ToString().Equals("Single")) Then
                _flowPath2 = _FLOW_PATH_SINGLE
            ElseIf (detectionSetting.Value.ToString().Equals("Dual")) Then
                _flowPath2 = _FLOW_PATH_REFERENCE
            ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
                _flowPath2 = _FLOW_PATH_REFERENCE_21
            End If
        End If
        If GetCurrentFlowPathValues().Contains(_additionalFlowPath) = False Then
            Dim detectionSetting As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If (detectionSetting.Value.ToString().Equals("Single")) Then
                _additionalFlowPath = _FLOW_PATH_SINGLE
            ElseIf (detectionSetting.Value.ToString().Equals("Dual")) Then
                _additionalFlowPath = _FLOW_PATH_REFERENCE
            ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
                _additionalFlowPath = _FLOW_PATH_REFERENCE_21
            End If
        End If
        If GetCurrentFlowPathValues().Contains(_additionalFlowPath2) = False Then
            Dim detectionSetting As DataClassifierBase = _detectionAdapter.GetDetectionValue("Detection")
            If (detectionSetting.Value.ToString().Equals("Single")) Then
                _additionalFlowPath2 = _FLOW_PATH_SINGLE
            ElseIf (detectionSetting.Value.ToString().Equals("Dual")) Then
                _additionalFlowPath2 = _FLOW_PATH_REFERENCE
            ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
                _additionalFlowPath2 = _FLOW_PATH_REFERENCE_21
            End If
        End If
    End Sub

    ''' <summary>
    ''' Translates a stored choice into the path key for GetResultReportPoint, reading the detection
    ''' settings on every call. For Dual with DetectionDual "3,4", "First" gives "3", "Second" gives
    ''' "4", and the reference subtraction gives "". Any combination not covered below returns "".
    ''' </summary>
    Private Function GetFlowPathToEvaluate(ByVal givenFlowPath As String) As String
        ' evaluating flow paths
        Dim flowPathToEvaluate As String = ""
        Dim detectionSetting As DataClassifierBase
        Dim detectionSetting1 As DataClassifierBase

        detectionSetting = _detectionAdapter.GetDetectionValue("Detection")

        ' In Single mode givenFlowPath is ignored and the value of the DetectionSingle setting is
        ' returned.
        If (detectionSetting.Value.ToString().Equals("Single")) Then
            detectionSetting1 = _detectionAdapter.GetDetectionValue("DetectionSingle")
            ' The setting value must be a StaticSetValue, otherwise CType throws
            ' InvalidCastException.
            flowPathToEvaluate = CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value
        ElseIf detectionSetting.Value.ToString().Equals("Dual") Then
            detectionSetting1 = _detectionAdapter.GetDetectionValue("DetectionDual")
            ' "1,2" and "2-1" select paths 1 and 2, while "3,4" and "4-3" select paths 3 and 4;
            ' for example, "2-1" with "First" yields "1".
            If givenFlowPath.Equals(_FLOW_PATH_FIRST) Then
                If (CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("1,2") Or CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("2-1")) Then
                    flowPathToEvaluate = _FLOW_PATH_1
                ElseIf CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("3,4") Or CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("4-3") Then
                    flowPathToEvaluate = _FLOW_PATH_3
                End If
            ElseIf givenFlowPath.Equals(_FLOW_PATH_SECOND) Then
                If (CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("1,2") Or CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("2-1")) Then
                    flowPathToEvaluate = _FLOW_PATH_2
                ElseIf CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("3,4") Or CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("4-3") Then
                    flowPathToEvaluate = _FLOW_PATH_4
                End If
            ElseIf CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("2-1") Then
                flowPathToEvaluate = "2-1"
            ElseIf CType(detectionSetting1.Value, Solrato.MethodRun.Model.StaticSetValue).Value.Equals("4-3") Then
                flowPathToEvaluate = "4-3"
            End If
        ElseIf (detectionSetting.Value.ToString().Equals("Multi")) Then
            ' Multi passes the numbered paths through unchanged and turns each reference name into
            ' its difference key, e.g. "reference 4-3" into "4-3".
            If givenFlowPath.Equals(_FLOW_PATH_1) Or givenFlowPath.Equals(_FLOW_PATH_2) Or _
                givenFlowPath.Equals(_FLOW_PATH_3) Or givenFlowPath.Equals(_FLOW_PATH_4) Then
                flowPathToEvaluate = givenFlowPath
            ElseIf givenFlowPath.Equals(_FLOW_PATH_REFERENCE_21) Then
                flowPathToEvaluate = "2-1"
            ElseIf givenFlowPath.Equals(_FLOW_PATH_REFERENCE_31) Then
                flowPathToEvaluate = "3-1"
            ElseIf givenFlowPath.Equals(_FLOW_PATH_REFERENCE_41) Then
                flowPathToEvaluate = "4-1"
            ElseIf givenFlowPath.Equals(_FLOW_PATH_REFERENCE_43) Then
                flowPathToEvaluate = "4-3"
            End If
        End If

        Return flowPathToEvaluate

    End Function

#Region "Detection changed"
    ''' <summary>
    ''' Adjusts the flow path(s) if the Detection mode was changed.
    ''' </summary>
    Private Sub _detectionAdapter_DetectionChanged() Handles _detectionAdapter.DetectionChanged
        ' Re-validates all four flow paths against the new mode. No change events are raised for
        ' the paths it alters, because SetFlowPath writes the fields directly.
        SetFlowPath()
    End Sub

#End Region

#Region "Verification"
    ''' <summary>
    ''' Collects every problem into message instead of stopping at the first, and returns False if
    ''' any check failed. It checks that first operands are not constants, that referenced report
    ''' points exist in this command's cycle list, and that each relative operand has a baseline
    ''' report point earlier in that list.
    ''' </summary>
    Public Overrides Function Verify(ByVal fieldList As KeyValueList, ByVal methodValues As KeyValueList, ByVal userDefinedVariables As StringCollection, ByRef message As System.Text.StringBuilder, ByVal verifyMode As BaseCommand.verificationMode) As Boolean
        Dim verified As Boolean = True
        Dim reportpointNameList As KeyValueList
        ' Read report point and test if they are available
        Dim baselineFound As Boolean

        ' The baseline searches below use this list's order: only entries before the target report
        ' point count.
        reportpointNameList = Me.CycleReference.GetReportPointsNames(Me.Id)

        ' This can only happen with settings loaded from a file, since the responseType1 setter
        ' ignores constant.
        If Me.responseType1 = ResponseType.constant Then
            message.Append(Me.GuiName + ": Response type 1 may not be a constant.")
            message.Append(Environment.NewLine)
            verified = False
        End If

        ' Test must detect whether the a base line exists before the desired report point containing the desired
        ' flow path (only for relative responses)
        If Me.responseType1 = ResponseType.relative Then
            ' Scans the entries in list order until it reaches the referenced id, and any baseline
            ' seen before that counts. With [A baseline, B, C], target C passes but target A
            ' fails, because the loop stops at once. If the id is not in the list, the whole list
            ' is scanned.
            baselineFound = False
            Dim counter As Integer
            For counter = 0 To reportpointNameList.Count - 1
                If CStr(reportpointNameList.Item(counter).Key).Equals(Me.reportPointId1) Then
                    ' Base line not found before report point
                    Exit For
                End If
                If Me.CycleReference.IsReportPointBaseLine(CStr(reportpointNameList.Item(counter).Key)) Then
                    ' Base line found before report point
                    baselineFound = True
                End If
            Next
            ' Check if all tests succeded
            If baselineFound = False Then
                message.Append(Me.GuiName + ": Report point 1 could not be set as relative response," _
                                + Environment.NewLine + "because there is no baseline report point to relate to.")
                message.Append(Environment.NewLine)
                verified = False
            End If
        End If

        'check if the report point exists
        If Not reportpointNameList.Contains(Me.reportPointId1) Then
            message.Append(Me.GuiName + ": The referenced report point 1 does not exist.")
            message.Append(Environment.NewLine)
            verified = False
        End If
        ' The second report point is checked only when the second operand is not a constant; the
        ' constant value itself is not checked.
        If Me.responseType2 <> ResponseType.constant Then
            If Not reportpointNameList.Contains(Me.reportPointId2) Then    'check if the report point exists
                message.Append(Me.GuiName + ": The referenced report point 2 does not exist.")
                message.Append(Environment.NewLine)
                verified = False
            End If

            ' Test must detect whether the a base line exists before the desired report point containing the desired
            ' flow path (only for relative responses)
            If Me.responseType2 = ResponseType.relative Then
                baselineFound = False
                Dim counter As Integer
                For counter = 0 To reportpointNameList.Count - 1
                    If CStr(reportpointNameList.Item(counter).Key).Equals(Me.reportPointId2) Then
                        ' Base line not found before report point
                        Exit For
                    End If
                    If Me.CycleReference.IsReportPointBaseLine(CStr(reportpointNameList.Item(counter).Key)) Then
                        ' Base line found before report point
                        baselineFound = True
                    End If
                Next
                ' Check if all tests succeded
                If baselineFound = False Then
                    message.Append(Me.GuiName + ": Report point 2 could not be set as relative response," _
                                    + Environment.NewLine + "because there is no baseline report point to relate to.")
                    message.Append(Environment.NewLine)
                    verified = False
                End If
            End If
        End If

        ' The additional operands are checked only while the additional condition is on, and the
        ' messages call them report points 3 and 4.
        If _useAdditionalCondition Then
            If Me.additionalResponseType1 = ResponseType.constant Then
                message.Append(Me.GuiName + ": Response type 3 may not be a constant.")
                message.Append(Environment.NewLine)
                verified = False
            End If

            If Not reportpointNameList.Contains(Me.additionalReportPointId1) Then
                message.Append(Me.GuiName + ": The referenced report point 3 does not exist.")
                message.Append(Environment.NewLine)
                verified = False
            End If

            ' Same baseline search as for report point 1.
            If Me.additionalResponseType1 = ResponseType.relative Then
                baselineFound = False
                Dim counter As Integer
                For counter = 0 To reportpointNameList.Count - 1
                    If CStr(reportpointNameList.Item(counter).Key).Equals(Me.additionalReportPointId1) Then
                        ' Base line not found before report point
                        Exit For
                    End If
                    If Me.CycleReference.IsReportPointBaseLine(CStr(reportpointNameList.Item(counter).Key)) Then
                        ' Base line found before report point
                        baselineFound = True
                    End If
                Next
                ' Check if all tests succeded
                If baselineFound = False Then
                    message.Append(Me.GuiName + ": Report point 3 could not be set as relative response," _
                                    + Environment.NewLine + "because there is no baseline report point to relate to.")
                    message.Append(Environment.NewLine)
                    verified = False
                End If
            End If

            If Me.additionalResponseType2 <> ResponseType.constant Then
                If Not reportpointNameList.Contains(Me.additionalReportPointId2) Then
                    message.Append(Me.GuiName + ": The referenced report point 4 does not exist.")
                    message.Append(Environment.NewLine)
                    verified = False
                End If

                If Me.additionalResponseType2 = ResponseType.relative Then
                    baselineFound = False
                    Dim counter As Integer
                    For counter = 0 To reportpointNameList.Count - 1
                        If CStr(reportpointNameList.Item(counter).Key).Equals(Me.additionalReportPointId2) Then
                            ' Base line not found before report point
                            Exit For
                        End If
                        If Me.CycleReference.IsReportPointBaseLine(CStr(reportpointNameList.Item(counter).Key)) Then
                            ' Base line found before report point
                            baselineFound = True
                        End If
                    Next
                    ' Check if all tests succeded
                    If baselineFound = False Then
                        message.Append(Me.GuiName + ": Report point 4 could not be set as relative response," _
                                        + Environment.NewLine + "because there is no baseline report point to relate to.")
                        message.Append(Environment.NewLine)
                        verified = False
                    End If
                End If
            End If
        End If

        ' True only if no check appended a message.
        Return verified
    End Function
#End Region

End Class
