' Represents one call of an APROG with its own parameter values and holds that call's consumption
' totals. The constructor runs the calculation once through Aprog.CalculateTimeBuffer, using a
' buffer dictionary pre-filled for A to D. Later CalculateTimeBuffer calls only hand back the
' stored totals. Clone makes a cycle for another call line that reuses this cycle's totals and
' Aprog without recalculating, and records method statistics again from the Aprog's commands.
Option Strict Off
Option Explicit On 

Imports log4net

Namespace MethodParsing
    ''' <summary>
    ''' Represents a cycle with the given parameterization for the selected APROG
    ''' Calculates consumption for a prarcticular cycle.
    ''' </summary>
    Friend Class Cycle
        Inherits RunItem

#Region "Variables"
        Private Shared _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)

        Private _aProgCallLine As String
        Private _cycleId As Integer
        Private _aProg As Aprog
        Private _buffer As Dictionary(Of String, Integer)
        Private _time As Integer
        Private _s3 As Integer
        Private _water As Integer
        Private _paletteId As Integer

        ''' <summary>
        ''' Values for the APROG parameters, in the order the parameters were declared.
        ''' </summary>
        Private _parameterList As ArrayList
        Private _lastFlowRate As Integer
#End Region

#Region "Properties"
        Public ReadOnly Property ParameterList() As ArrayList
            Get
                Return _parameterList
            End Get
        End Property

        Public Overrides ReadOnly Property PaletteId() As Integer
            Get
                Return _paletteId
            End Get
        End Property

        Public ReadOnly Property AProg() As Aprog
            Get
                Return _aProg
            End Get
        End Property

        Public ReadOnly Property LastFlowRate() As Integer
            Get
                Return _lastFlowRate
            End Get
        End Property

        Public Overrides ReadOnly Property ItemString() As String
            Get
                Return _aProgCallLine
            End Get
        End Property
#End Region

#Region "Public menthods"
        Public Sub New(ByVal aProgCallLine As String, ByVal cycleId As Integer, ByVal aProg As Aprog, ByVal parameterList As ArrayList)
            _aProgCallLine = aProgCallLine
            _cycleId = cycleId
            _aProg = aProg
            _parameterList = parameterList
            ' Keys A to D start at 0 so that Aprog can add to them; a BUFFER selection outside
            ' these keys fails and surfaces as FailedToCreateCycle.
            _buffer = New Dictionary(Of String, Integer)
            _buffer.Add("A", 0)
            _buffer.Add("B", 0)
            _buffer.Add("C", 0)
            _buffer.Add("D", 0)

            If _log.IsDebugEnabled Then
                _log.Debug(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")
                _log.Debug(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")
                _log.Debug("Calclating cycle consumption:")
                _log.Debug("    Cycle:" & _cycleId)
                _log.Debug("    AProg:" & _aProg.Name)
                _log.Debug(ControlChars.Lf)
            End If

            Try
                MethodParser.UppdateMethodStatistics("Cycle using AProg " & _aProg.Name)
                ' Totals accumulate into this cycle's own fields, which start at 0.
                _aProg.CalculateTimeBuffer(_parameterList, _buffer, _time, _s3, _water)
                ' Read right after the calculation, because the shared Aprog overwrites this value
                ' on its next call.
                _lastFlowRate = _aProg.LastFlowRate
            Catch e As Exception
                Throw New MethodParserException(MethodParserExceptionType.FailedToCreateCycle, {"Cycle: " & _cycleId.ToString, "AProg: " & _aProg.Name}, e)
            End Try

            If _log.IsDebugEnabled Then
                _log.Debug(ControlChars.Lf)
                _log.Debug("<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<")
                _log.Debug("<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<")
            End If
        End Sub

        ''' <summary>
        ''' Used only by Clone, which fills every field itself.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Public Function Clone(ByVal aprogCallLine As String, ByVal cycleId As Integer, ByVal parameterList As ArrayList) As Cycle
            Dim cycle As New Cycle

            If _log.IsDebugEnabled Then
                _log.Debug(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")
                _log.Debug(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")
                _log.Debug("Cloned Cycle:")
                _log.Debug("    From Cycle:" & _cycleId)
                _log.Debug("    To Cycle:" & cycleId)
                _log.Debug("    AProg:" & _aProg.Name)
                _log.Debug(ControlChars.Lf)
            End If

            cycle._aProgCallLine = aprogCallLine
            cycle._cycleId = cycleId
            ' parameterList is stored, but the totals below are copied from this cycle, so it does
            ' not change them.
            cycle._parameterList = parameterList
            ' The clone holds the same dictionary instance as this cycle, not a copy, so a change
            ' made through either cycle shows in both.
            cycle._buffer = _buffer
            cycle._time = _time
            cycle._s3 = _s3
            cycle._water = _water
            cycle._lastFlowRate = _lastFlowRate
            cycle._aProg = _aProg

            MethodParser.UppdateMethodStatistics("Cycle using AProg " & _aProg.Name)
            ' Statistics are recorded per command with each command's own evaluator, repeating the
            ' entries that a full calculation records.
            For Each c As MethodCommand In _aProg.Commands
                MethodParser.UppdateMethodStatistics(c.CommandWithParameters(c.Evaluator))
            Next

            If _log.IsDebugEnabled Then
                _log.Debug(ControlChars.Lf)
                _log.Debug("<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<")
                _log.Debug("<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<")
            End If

            Return cycle
        End Function

        Public Overrides Sub CalculateTimeBuffer(ByRef buffer As Dictionary(Of String, Integer), ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
            ' Hands out this cycle's own dictionary, so a caller that edits it changes the stored
            ' totals.
            buffer = _buffer
            time = _time
            s3 = _s3
            water = _water
        End Sub

        Public Overrides Sub CalculateTimeBuffer(ByRef buffer As Integer, ByRef time As Integer, ByRef s3 As Integer, ByRef water As Integer)
        End Sub

#End Region

    End Class

End Namespace
