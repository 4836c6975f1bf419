' Exposes a Sample step's settings to the method editor and checks values entered for them. Many
' members look up one data classifier by a key constant through GetDataClassifierObject, then read
' its IsVariable flag, read or write its value, or hand a candidate value to that field's own
' Verify. The verifiers share one contract: on failure they append a localized heading, built from
' a shared message section, a per-check key, the step's GuiName and usually the value, plus any
' detail text, to a caller-owned StringBuilder and return False. The volume checks derive a volume
' as contact time times flow rate over 60, or, in fixed-flow mode, turn the volume range into a
' contact-time window. Upper limits for buffer injection come from the current constraints and
' depend on Purpose.
Imports System.Text

Imports Solrato.MethodRun.Designer
Imports Solrato.MethodRun.Model
Imports Solrato.S200.MethodRun.CommandCapture
Imports Solrato.Framework
Imports Solrato.MessageManagement

Partial Public Class Sample
    Inherits Solrato.MethodRun.Model.BaseCommand


    ''' <summary>
    ''' The backing classifier must be a SystemData whose Value is a PositionValue. If the
    ''' classifier is absent, both Get and Set throw NullReferenceException; any other type
    ''' throws InvalidCastException.
    ''' </summary>
    Friend Property AdaptiveWashPosition() As String
        Get
            Return CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION), _
                        Solrato.MethodRun.Model.SystemData).Value, PositionValue).Value
        End Get
        Set(ByVal Value As String)
            ' The new position is written into the PositionValue object that the classifier
            ' already holds, so that object is changed in place rather than replaced by a new one.
            CType(CType(Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_POSITION), _
                        Solrato.MethodRun.Model.SystemData).Value, PositionValue).Value = Value
            ' Raised after the value is stored, so handlers read the new position. It is
            ' raised on every assignment, even when the value is unchanged.
            RaiseEvent ExtraWashWithChanged()
        End Set
    End Property

    ''' <summary>
    ''' Each Is...Variable property returns False when the step has no such field, so a missing
    ''' field reads as not variable instead of failing. A field that does exist must be a
    ''' FieldData, or the cast throws.
    ''' </summary>
    Friend ReadOnly Property IsSampleNameVariable() As Boolean
        Get
            ' The lookup result is kept in a local so that the Nothing test and the cast act on
            ' the same object from a single lookup.
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifySolutionAName checks.
    ''' </summary>
    Friend ReadOnly Property IsSampleANameVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifyAcidSolutionName checks.
    ''' </summary>
    Friend ReadOnly Property IsAcidSolutionNameVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_ACID_NAME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keyed on the acidification time field, the one VerifyWaitAfterAcidification checks.
    ''' </summary>
    Friend ReadOnly Property IsAcidificationVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifyNeutralizationSolutionName checks.
    ''' </summary>
    Friend ReadOnly Property IsNeutralizationSolutionNameVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the flow rate field that VerifyFlowRate checks as text.
    ''' </summary>
    Friend ReadOnly Property IsFlowRateVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_FLOW)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifyContactTime checks.
    ''' </summary>
    Friend ReadOnly Property IsContactTimeVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifyDissociationTime checks.
    ''' </summary>
    Friend ReadOnly Property IsDissociationTimeVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = _
                Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that VerifySolutionAFistContactTime checks.
    ''' </summary>
    Friend ReadOnly Property IsSolutionAFirstContactTimeVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = _
                Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag of the field that both VerifySolutionASecondContactTime and
    ''' VerifySampleASecondContactTime check.
    ''' </summary>
    Friend ReadOnly Property IsSolutionASecondContactTimeVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = _
                Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keyed on the same field that VerifyExtraWashSolutionName verifies.
    ''' </summary>
    Friend ReadOnly Property IsExtraWashVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsStabilizationPeriodVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_STABILIZATION_PERIOD)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixWithSolutionVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_SOLUTION)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixWithFractionVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_MIX_WITH_FRACTION)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixStabilizationPeridodVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = _
                Me.GetDataClassifierObject(_DYN_DATA_MIX_STABILIZATION_PERIOD)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsAdaptiveWashSolutionVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_SOLUTION)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Friend ReadOnly Property IsAdaptiveWashValueVariable() As Boolean
        Get
            Dim classifier As DataClassifierBase = Me.GetDataClassifierObject(_DYN_DATA_ADAPTIVE_WASH_VALUE)
            If classifier Is Nothing Then
                Return False
            Else
                Return CType(classifier, FieldData).IsVariable
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property RequiredDataCollectionRate() As Integer
        Get
            ' A constant 1 that depends on no field, constraint or purpose of the step.
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property Refereable() As Boolean
        Get
            ' Always True for this command, whatever its settings.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shared, so the purpose constant can be read and compared without a Sample instance; the next
    ''' two properties work the same way.
    ''' </summary>
    Public Shared ReadOnly Property EvaluationPurposeKineticsAffinity() As String
        Get
            Return _EVALUATION_PURPOSE_KINETICS_AFFINITY
        End Get
    End Property

    Public Shared ReadOnly Property EvaluationPurposeKineticsHetrogenous() As String
        Get
            Return _EVALUATION_PURPOSE_KINETICS_HETEROGENOUS
        End Get
    End Property

    Public Shared ReadOnly Property SamplePositionFieldExtension() As String
        Get
            Return _DYN_DATA_POS
        End Get
    End Property

    ''' <summary>
    ''' Read from the current constraints whatever the purpose, unlike the buffer-injection
    ''' limits below.
    ''' </summary>
    Public ReadOnly Property SolutionBMaxVolume() As Integer
        Get
            ' GetCurrentConstraints is called on every read rather than cached here, and the item
            ' value is converted to Integer on return.
            Return Me.GetCurrentConstraints().ItemValue(_CONSTRAINT_MAX_VOLUME)
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 for any purpose other than buffer injection; the constraint is read only for
    ''' that purpose. The next two properties follow the same rule.
    ''' </summary>
    Public ReadOnly Property SolutionAPreSampleMaxVolume() As Integer
        Get
            ' Equals is called on Purpose itself, so a Purpose of Nothing would throw
            ' NullReferenceException here instead of returning 0.
            If Not Me.Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return 0
            End If
            ' Reached only for buffer injection; any other purpose has already returned 0.
            Return Me.GetCurrentConstraints().ItemValue(_CONSTRAINT_MAX_SOLUTION_A_FIRST_VOLUME)
        End Get
    End Property

    Public ReadOnly Property SolutionAPostSampleContactTimeMaxValue() As Integer
        Get
            If Not Me.Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return 0
            End If
            Return Me.GetCurrentConstraints().ItemValue(_CONSTRAINT_MAX_SOLUTION_A_SECOND_CONTACT_TIME)
        End Get
    End Property

    Public ReadOnly Property BufferInjectionMaxVolume() As Integer
        Get
            If Not Me.Purpose.Equals(_PURPOSE_BUFFER_INJECTION) Then
                Return 0
            End If
            Return Me.GetCurrentConstraints().ItemValue(_CONSTRAINT_MAX_ABA_SOLUTION_INJECTION_VOLUME)
        End Get
    End Property

    Public Sub New()
        ' Adds nothing beyond the base constructor.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The field's own Verify writes its detail text into listMessage. On failure, the
    ''' localized heading, a space and those details are appended to message. message is never
    ''' cleared here, so callers can collect the failures of several checks in one builder, and
    ''' nothing is appended on success. Unlike the Is...Variable properties, this does not check
    ''' for a missing field, so the field must exist.
    ''' </summary>
    Public Function VerifySolutionName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        ' Detail text is gathered apart from message, so nothing reaches the caller's builder
        ' unless the check fails.
        Dim listMessage As New StringBuilder()

        ' CType of a missing classifier gives Nothing, and reading .Value on it then throws
        ' NullReferenceException. The value's Verify alone decides pass or fail.
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_NAME), FieldData).Value.Verify(value, _
            listMessage) Then
            ' GuiName and then the rejected value are passed as the message arguments; the text
            ' stored under the section and key decides where they appear.
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION, _
                                                       New String() {Me.GuiName, value})
            ' No newline is added, so text appended by the next failing verifier follows
            ' directly after these details.
            message.Append(strmessage & " ")
            ' The field's own explanation follows the heading, so the caller sees both which step
            ' and value failed and why.
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the Solution A name field with its own message key.
    ''' </summary>
    Public Function VerifySolutionAName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listmessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_NAME), FieldData).Value.Verify(value, _
            listmessage) Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION_A, _
                                                       New String() {Me.GuiName, value})
            message.Append(strmessage & " ")
            message.Append(listmessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the first contact time as text; the volume implied by a first contact time is checked
    ''' separately, as an Integer, by VerifySampleAVolume.
    ''' </summary>
    Public Function VerifySolutionAFistContactTime(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listmessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_CONTACT_TIME), FieldData).Value.Verify( _
            value, listmessage) Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION_A_FIRST_CONTCT_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strmessage & " ")
            message.Append(listmessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the Solution A second contact time field.
    ''' </summary>
    Public Function VerifySolutionASecondContactTime(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listmessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).Value.Verify( _
            value, listmessage) Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION_A_SECOND_CONTCT_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strmessage & " ")
            message.Append(listmessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the acid solution name field.
    ''' </summary>
    Public Function VerifyAcidSolutionName(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listmessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_ACID_NAME), FieldData).Value.Verify(value, listmessage) _
            Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_ACID_SOLUTION, _
                                                       New String() {Me.GuiName, value})
            message.Append(strmessage & " ")
            message.Append(listmessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the acidification time field as text, with the acidification time message key.
    ''' </summary>
    Public Function VerifyWaitAfterAcidification(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_ACIDIFICATION_TIME), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_ACIDIFICATION_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strmessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the neutralization solution name field.
    ''' </summary>
    Public Function VerifyNeutralizationSolutionName(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_NAME), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_NEUTRALIZATION_SOLUTION, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Its message key is also used for the second line of the fixed-flow volume checks, so one
    ''' text serves both a rejected contact time field and a contact time outside a derived window.
    ''' </summary>
    Public Function VerifyContactTime(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_CONTACT_TIME), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_CONTACT_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the same field and uses the same message as VerifySolutionASecondContactTime.
    ''' </summary>
    Public Function VerifySampleASecondContactTime(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_SECOND_CONTACT_TIME), FieldData).Value.Verify( _
            value, listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION_A_SECOND_CONTCT_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the dissociation time field.
    ''' </summary>
    Public Function VerifyDissociationTime(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_DISSOCIATION_TIME), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_DISSOCIATION_TIME, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the flow rate as text. The volume checks take a rate as an Integer and do not call
    ''' this, so they do not test a rate against this field.
    ''' </summary>
    Public Function VerifyFlowRate(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_FLOW), FieldData).Value.Verify(value, listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_FLOW_RATE, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Passes only when value is one of the flow paths currently offered for this step. message
    ''' is taken ByRef but only appended to, so the caller's builder is the one extended.
    ''' </summary>
    Public Function VerifyFlowPath(ByVal value As String, ByRef message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        listMessage.Length = 0
        ' The allowed set is fetched when the call is made, so it follows the step's current
        ' state; with an empty set every value fails.
        If Not Me.GetCurrentFlowPathValues().Contains(value) Then
            Dim strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_FLOW_PATH, _
                                                       New String() {Me.GuiName, value})
            ' listMessage is still empty at this point, so the appended text is the heading, a
            ' space and a newline. This verifier ends its text with a newline; the other name
            ' and time verifiers do not.
            message.Append(strmessage & " " & listMessage.ToString() & System.Environment.NewLine)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the extra wash solution field.
    ''' </summary>
    Public Function VerifyExtraWashSolutionName(ByVal value As String, ByVal message As StringBuilder) _
        As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_EXTRA_WASH_W_SOLUTION), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_EXTRAWASH_SOLUTION, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The value is passed as the typed text; any parsing to a number is left to the field's
    ''' Verify.
    ''' </summary>
    Public Function VerifyConcentration(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_CONC), FieldData).Value.Verify(value, listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_CONCENTRATION, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Same flow as VerifySolutionName, against the molecular weight field.
    ''' </summary>
    Public Function VerifyMolecularWeight(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_MW), FieldData).Value.Verify(value, listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_MW, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same flow as VerifySolutionName, against the dilution factor field.
    ''' </summary>
    Public Function VerifyDilutionFactor(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_DILUTIONFACTOR), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_DILUTION_FACTOR, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    Public Function VerifyDiffCoeficient(ByVal value As String, ByVal message As StringBuilder) As Boolean
        Dim listMessage As New StringBuilder()
        If Not CType(Me.GetDataClassifierObject(_DYN_DATA_DIFF_COEFICIENT), FieldData).Value.Verify(value, _
            listMessage) Then
            Dim strMessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_DILUTION_FACTOR, _
                                                       New String() {Me.GuiName, value})
            message.Append(strMessage & " ")
            message.Append(listMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' With fixedFlowRate False, the volume is derived from flowRate and contactTime and
    ''' checked against the volume field. With it True, the flow rate is held and the volume
    ''' range becomes a contact-time window, so the failure text speaks of contact time rather
    ''' than volume.
    ''' </summary>
    Public Function VerifySampleVolume(ByVal flowRate As Integer, ByVal contactTime As Integer, _
                                       ByVal message As StringBuilder, _
                                       Optional ByVal fixedFlowRate As Boolean = False) As Boolean
        ' Holds only the volume field's detail text; the fixed-flow branch never uses it.
        Dim verifyMessage As New StringBuilder()
        If Not fixedFlowRate Then
            ' VB's / always divides as Double, and the assignment to Integer rounds to the
            ' nearest whole number, with ties going to the even one. For example, a contact
            ' time of 90 at a flow rate of 30 gives 2700 / 60 = 45, and 100 at 25 gives 41.67,
            ' which becomes 42.
            Dim value As Integer = contactTime * flowRate / 60
            ' The derived Integer, not text, goes to Verify, and the classifier is used without a
            ' FieldData cast. A missing volume field makes this line throw NullReferenceException.
            If Not Me.GetDataClassifierObject(_DYN_DATA_VOL).Value.Verify(value, verifyMessage) Then
                ' value is an Integer placed in a String array; the implicit conversion
                ' formats it with the current culture.
                Dim Strmessage As String = _
                    MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                           _VERIFY_MESSAGE_VOLUME, _
                                                           New String() {Me.GuiName, value})
                ' The heading reports the derived volume rather than the inputs, so for a contact
                ' time of 100 at a flow rate of 25 it names 42.
                message.Append(Strmessage & " ")
                message.Append(verifyMessage.ToString())
                Return False
            Else
                Return True
            End If
        Else
            ' The volume field's value must be an IntegerRangeValue; any other type fails here
            ' with InvalidCastException.
            Dim range As IntegerRangeValue = Me.GetDataClassifierObject(_DYN_DATA_VOL).Value
            ' Turns the volume range into contact-time limits for the given flow rate,
            ' rounding each bound to the nearest Integer. For example, a volume range of 10 to
            ' 200 at a flow rate of 30 gives 20 to 400. A flow rate of zero makes the quotient
            ' infinite or NaN, and the conversion to Integer then throws OverflowException.
            Dim minCt As Integer = range.Min * 60 / flowRate
            ' Computed like minCt; a range of 10 to 200 at a flow rate of 7 gives exact bounds of
            ' 85.71 and 1714.29, which round to 86 and 1714.
            Dim maxCt As Integer = range.Max * 60 / flowRate
            ' Both bounds are inclusive, so a contact time equal to the rounded minCt or maxCt
            ' passes.
            If contactTime < minCt OrElse contactTime > maxCt Then
                Dim strMessage As String = _
                    MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                           _VERIFY_MESSAGE_VOLUME_WITH_FIXED_FLOW, _
                                                           New String() {Me.GuiName})
                ' The heading carries only GuiName; the contact time the caller gave appears
                ' only in the second message.
                message.Append(strMessage)
                ' The newline puts the fixed-flow heading and the contact-time line on separate
                ' lines.
                message.Append(System.Environment.NewLine)
                ' The contact-time message key is reused here, and contactTime is formatted
                ' explicitly with the current culture before it is passed in.
                strMessage = _
                             MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                                    _VERIFY_MESSAGE_CONTACT_TIME, _
                                                                    New String() {Me.GuiName, _
                                                                                  contactTime.ToString( _
                                                                                      System.Globalization. _
                                                                                          CultureInfo. _
                                                                                          CurrentCulture)})
                ' The range suffix is built here rather than taken from the message manager,
                ' and nothing is appended after it, not even a newline.
                strMessage &= " It must be in the range " & minCt & "-" & maxCt
                message.Append(strMessage)
                Return False
            End If
            ' Reached only when contactTime lies inside the window; nothing is appended to
            ' message.
            Return True
        End If
    End Function

    Public Function VerifySampleAVolume(ByVal flowRate As Integer, ByVal firstContactTime As Integer, _
                                        ByVal message As StringBuilder) As Boolean
        ' Collects only the Solution A first volume field's detail text for a failure.
        Dim verifyMessage As New StringBuilder()

        ' Same formula as VerifySampleVolume: a first contact time of 120 at a flow rate of 10
        ' gives 1200 / 60 = 20. There is no fixed-flow mode here.
        Dim value As Integer = firstContactTime * flowRate / 60
        ' A firstContactTime or flowRate of zero gives a volume of 0, and only the field's Verify
        ' decides whether 0 is accepted.
        If Not Me.GetDataClassifierObject(_DYN_DATA_SAMPLE_A_FIRST_VOL).Value.Verify(value, verifyMessage) _
            Then
            Dim Strmessage As String = _
                MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                       _VERIFY_MESSAGE_SOLUTION_A_FIRST_VOLUME, _
                                                       New String() {Me.GuiName, value})
            ' As in VerifySampleVolume, the heading names the derived volume, not the contact time
            ' or flow rate passed in.
            message.Append(Strmessage & " ")
            message.Append(verifyMessage.ToString())
            Return False
        Else
            Return True
        End If
    End Function

    Public Function VerifyAcidSolutionVolume(ByVal contactTime As Integer, ByVal message As StringBuilder) _
        As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The fixedFlowRate switch works as in VerifySampleVolume, with the neutralization volume
    ''' field and its messages in place of the sample volume ones, and only a contact time taken as
    ''' an argument.
    ''' </summary>
    Public Function VerifyNeutralizationSolutionVolume(ByVal contactTime As Integer, ByVal message As StringBuilder, _
                                                       Optional ByVal fixedFlowRate As Boolean = False) As Boolean
        Dim verifyMessage As New StringBuilder()
        If Not fixedFlowRate Then
            ' Uses the step's own FlowRate rather than an argument, so that value must be set
            ' before this check runs. The rounding follows the same rule as in
            ' VerifySampleVolume.
            Dim value As Integer = contactTime * Me.FlowRate / 60
            ' A contact time of 60 with a FlowRate of 20 gives 1200 / 60 = 20 as the volume
            ' checked.
            If Not Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_VOL).Value.Verify(value, verifyMessage) _
                Then
                ' The heading carries the derived volume, formatted by the implicit
                ' Integer-to-String conversion.
                Dim Strmessage As String = _
                    MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                           _VERIFY_MESSAGE_NEUTRALIZATION_VOL, _
                                                           New String() {Me.GuiName, value})
                message.Append(Strmessage & " ")
                message.Append(verifyMessage.ToString())
                Return False
            Else
                Return True
            End If
        Else
            ' As in VerifySampleVolume, the field's value must be an IntegerRangeValue, or the
            ' assignment throws InvalidCastException.
            Dim range As IntegerRangeValue = Me.GetDataClassifierObject(_DYN_DATA_NEUTRALIZATION_VOL).Value
            ' Same conversion as in VerifySampleVolume, using the step's FlowRate; a FlowRate
            ' of zero throws OverflowException when the result is converted to Integer.
            Dim minCt As Integer = range.Min * 60 / Me.FlowRate
            Dim maxCt As Integer = range.Max * 60 / Me.FlowRate
            ' Same inclusive test as in VerifySampleVolume; a range of 5 to 50 with a FlowRate of
            ' 15 gives a window of 20 to 200.
            If contactTime < minCt OrElse contactTime > maxCt Then
                Dim strMessage As String = _
                    MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                           _VERIFY_MESSAGE_NEUTRALIZATION_VOL_WITH_FIXED_FLOW, _
                                                           New String() {Me.GuiName})
                message.Append(strMessage)
                ' Separates the fixed-flow heading from the contact-time line that follows.
                message.Append(System.Environment.NewLine)
                strMessage = _
                             MessageManager.Instance.GetMessageText(_VERIFY_MESSAGE_SECTION, _
                                                                    _VERIFY_MESSAGE_CONTACT_TIME, _
                                                                    New String() {Me.GuiName, _
                                                                                  contactTime.ToString( _
                                                                                      System.Globalization. _
                                                                                          CultureInfo. _
                                                                                          CurrentCulture)})
                ' The integer bounds are concatenated in their default string form, so for the
                ' example above the suffix reads It must be in the range 20-200.
                strMessage &= " It must be in the range " & minCt & "-" & maxCt
                message.Append(strMessage)
                Return False
            End If
            ' Reached only when contactTime lies inside the window; message is left untouched.
            Return True
        End If
    End Function

End Class
