Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms.RackTray

Namespace Mdl

    Public Class MDLProcedure
        Inherits MDLSection

        Private _mdlSubMethod As MDLSubMethod
        Private _name As String
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Creates a procedure within a sub method.
        ''' </summary>
        ''' <param name="mdlSubMethod">the parent sub method for the created procedure</param>
        ''' <param name="cmdConfiguration">the command configuration to be used while parsing and compiling this procedure</param>
        ''' <param name="needles">the needles configuration</param>
        ''' <param name="name">the name of the procedure</param>
        ''' <param name="methodLines">the raw method text lines</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal mdlSubMethod As MDLSubMethod, ByVal cmdConfiguration As CommandConfiguration, ByVal needles As NeedlesConfiguration, ByVal name As String, ByVal methodLines As String)
            MyBase.New(cmdConfiguration, needles, methodLines)
            _name = name
            _mdlSubMethod = mdlSubMethod
        End Sub

        Public Function GetVariable(ByVal name As String) As MDLMethodVariable
            If Variables.ContainsVariable(name) Then
                Dim v As MDLMethodVariable = Variables.Item(name)
                ' Variables are evaluated on first read; the flag is checked on every lookup, so a
                ' variable flagged again is evaluated again.
                If v.NeedsEvaluation Then EvaluateVariable(v)
                Return v
            ElseIf _mdlSubMethod IsNot Nothing Then
                ' Names not declared in this procedure fall through to the parent sub method, so a
                ' local variable hides a sub method variable of the same name.
                Return _mdlSubMethod.GetVariable(name)
            Else
                ' Without a parent sub method, an unknown name yields Nothing rather than an
                ' exception.
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same lookup order as GetVariable, but returns only the value text.
        ''' </summary>
        Public Function GetVariableValue(ByVal name As String) As String
            If Variables.ContainsVariable(name) Then
                Dim v As MDLMethodVariable = Variables.Item(name)
                If v.NeedsEvaluation Then EvaluateVariable(v)
                Return v.Value
            ElseIf _mdlSubMethod IsNot Nothing Then
                Return _mdlSubMethod.GetVariableValue(name)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
