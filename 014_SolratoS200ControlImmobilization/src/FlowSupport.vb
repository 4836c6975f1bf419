' Holds the allowed flow-rate range and the MDL flow lines, loaded once by the shared constructor
' on first use of the class. ParseAndVerifyFlow checks user text against that range, and
' GetMDLMethodLines fills a chosen flow into the template.
Option Compare Text

Imports System

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

Class FlowSupport
    Public Const DEFAULT_FLOW As Integer = 10

    Private Shared _minFlow As Integer
    Private Shared _maxFlow As Integer
    Private Shared _methodLines As String

    Private Const _FLOW_SECTION As String = "Flow"
    Private Const _MINFLOW_KEY As String = "MinFlow"
    Private Const _MAXFLOW_KEY As String = "MaxFlow"
    Private Const _METHODLINES_KEY As String = "MethodLines"
    Private Const _FLOW_VARIABLE As String = "Flow"

    ''' <summary>
    ''' The range is the intersection of the wizard's configured limits and the instrument's limits:
    ''' configured 1–100 with instrument 5–50 gives 5–50.
    ''' </summary>
    Shared Sub New()
        _minFlow = WizardDefinition_gb.GetInteger(_FLOW_SECTION, _MINFLOW_KEY)
        _maxFlow = WizardDefinition_gb.GetInteger(_FLOW_SECTION, _MAXFLOW_KEY)

        Dim fr_min As Integer
        Dim fr_max As Integer
        InstrumentManager.Instance.CommandConfiguration.GetFlowRange(fr_min, fr_max)

        _minFlow = System.Math.Max(_minFlow, fr_min)
        _maxFlow = System.Math.Min(_maxFlow, fr_max)

        _methodLines = WizardDefinition_gb.GetString(_FLOW_SECTION, _METHODLINES_KEY)
    End Sub

    Public Shared ReadOnly Property MinFlow() As Integer
        Get
            Return _minFlow
        End Get
    End Property

    Public Shared ReadOnly Property MaxFlow() As Integer
        Get
            Return _maxFlow
        End Get
    End Property

    Public Shared Function ParseAndVerifyFlow(ByVal flowString As String, ByRef returnedFlow As Integer, ByRef returnedErrorMessage As String) As Boolean
        Dim flowDouble As Double
        ' NumberStyles.Integer rejects decimals such as "10.5". Any parse failure becomes a huge
        ' negative value, so the range check below reports it. On failure returnedFlow is left
        ' unchanged.
        If Not Double.TryParse(flowString, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.CurrentInfo, flowDouble) Then flowDouble = -9.0E+99
        If (flowDouble < _minFlow) OrElse (flowDouble > _maxFlow) Then
            returnedErrorMessage = "Invalid flow rate. Valid range " & _minFlow.ToString() & " - " & _maxFlow.ToString() & " (integer values only)"
            Return False
        End If
        returnedErrorMessage = ""
        returnedFlow = CInt(flowDouble)
        Return True
    End Function

    ''' <summary>
    ''' Replaces the $(Flow) placeholder, so flow 20 puts "20" into the lines.
    ''' </summary>
    Public Shared Function GetMDLMethodLines(ByVal flow As Integer) As String
        Return Replace(_methodLines, "$(Flow)", flow.ToString)
    End Function
End Class
