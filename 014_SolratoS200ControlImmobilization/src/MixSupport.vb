' Computes how much of two source solutions a mixing step needs and produces the method lines that
' perform the mix. The limits are read once, in the shared constructor, from the instrument's
' command configuration and the wizard definition's Mix section, and every later call reuses them.
' GetMethodLines calls CalculateSourceVolumeRange for each source to get a lower bound. It then
' grows the mix volume until both sources' computed volumes reach that bound, and fills the
' template's variables. ParseAndVerifyRatio checks a user-entered ratio against the configured
' limits before the ratio is used in these calculations.
Option Strict On
Option Explicit On 

Imports System.Text

Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.ApplicationManagement.WizardManagerBase

Friend Class MixSupport

    Public Const DEFAULT_MIXPERCENT As Integer = 50

    Private Shared _commandName As String

    ''' <summary>
    ''' Holds the template text. Each calculation builds a fresh MDLSection from this string, so
    ''' substitutions made in one call never alter the shared template.
    ''' </summary>
    Private Shared _methodLines As String
    Private Shared _minVolume As Integer
    Private Shared _maxVolume As Integer
    Private Shared _minRatio As Integer
    Private Shared _maxRatio As Integer
    Private Shared _maxVialDeadVolume As Integer
    Private Shared _minSourceVolume As Integer

    Private Const _MIX_SECTION As String = "Mix"
    Private Const _METHODLINES_KEY As String = "MethodLines"
    Private Const _MIXCOMMAND_KEY As String = "MixCommand"
    Private Const _MAXVIALDEADVOLUME_KEY As String = "MaxVialDeadVolume"
    Private Const _MINSOURCEVOLUME_KEY As String = "MinSourceVolume"
    Private Const _POSITION1_VARIABLE As String = "Pos1"
    Private Const _POSITION2_VARIABLE As String = "Pos2"
    Private Const _MIXPOSITION_VARIABLE As String = "MixPos"
    Private Const _VOLUME_VARIABLE As String = "Volume"
    Private Const _RATIO_VARIABLE As String = "Ratio"

    ''' <summary>
    ''' Runs once, before the first use of any shared member. The command name must be read first
    ''' because the Volume and Ratio ranges are looked up under it.
    ''' </summary>
    Shared Sub New()
        Dim _CommandDefinition As CommandConfiguration = InstrumentManager.Instance.CommandConfiguration
        _commandName = WizardDefinition_gb.GetString(_MIX_SECTION, _MIXCOMMAND_KEY)
        _CommandDefinition.GetDefinedParameterIntegerRange(_commandName, _VOLUME_VARIABLE, _minVolume, _maxVolume)
        _CommandDefinition.GetDefinedParameterIntegerRange(_commandName, _RATIO_VARIABLE, _minRatio, _maxRatio)
        _minSourceVolume = WizardDefinition_gb.GetInteger(_MIX_SECTION, _MINSOURCEVOLUME_KEY)
        _maxVialDeadVolume = WizardDefinition_gb.GetInteger(_MIX_SECTION, _MAXVIALDEADVOLUME_KEY)
        _methodLines = WizardDefinition_gb.GetString(_MIX_SECTION, _METHODLINES_KEY)
    End Sub

    Public Shared ReadOnly Property MinVolume() As Integer
        Get
            Return _minVolume
        End Get
    End Property

    Public Shared ReadOnly Property MaxVolume() As Integer
        Get
            Return _maxVolume
        End Get
    End Property

    Public Shared ReadOnly Property MaxVialDeadVolume() As Integer
        Get
            Return _maxVialDeadVolume
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when ratioText parses as an integer inside the configured Ratio range.
    ''' ratio receives the parsed value, and returnedErrorMessage is set only on failure, naming
    ''' dataName in lower case.
    ''' </summary>
    Public Shared Function ParseAndVerifyRatio( _
                ByVal ratioText As String, _
                ByVal dataName As String, _
                ByRef ratio As Integer, _
                ByRef returnedErrorMessage As String) As Boolean

        If Not TryParseInteger(ratioText, ratio) Then
            ' A parse failure is forced to Integer.MinValue so that the range test below rejects
            ' it with the same message as an out-of-range number.
            ratio = Integer.MinValue
        End If

        If (ratio < _minRatio) OrElse (ratio > _maxRatio) Then
            returnedErrorMessage = "Invalid " & dataName.ToLower & ". Valid range " & _
                                    (_minRatio.ToString & " - " & _
                                      _maxRatio.ToString) & " (integer values only)"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gives the range of volume that source 1 or 2 contributes across the possible mix sizes. The
    ''' largest mix is the configured maximum volume plus the vial dead volume, and the smallest is
    ''' the minimum plus the dead volume. With ratio 30 and a largest mix of 220, CalculateVolume
    ''' receives "Ratio=70;Volume=220". A volumeIndex other than 1 or 2 throws
    ''' ImmobilizationException.
    ''' </summary>
    Public Shared Sub CalculateSourceVolumeRange( _
                ByVal volumeIndex As Integer, _
                ByVal ratio As Integer, _
                ByRef minVolume As Integer, _
                ByRef maxVolume As Integer)

        Dim mdlSection As New MDLSection(_methodLines)

        Dim ExtraVolume As Integer = _maxVolume + _maxVialDeadVolume
        Dim _mixLine As New StringBuilder
        _mixLine.Append(_RATIO_VARIABLE)
        _mixLine.Append("="c)
        ' The template's Ratio is component 1's percentage, so the caller's ratio, which is
        ' component 2's share, is inverted here.
        _mixLine.Append((100 - ratio).ToString)
        _mixLine.Append(";")
        _mixLine.Append(_VOLUME_VARIABLE)
        _mixLine.Append("="c)

        Dim _variable As MDLSectionPositionVariable
        Select Case volumeIndex
            Case 1
                _variable = mdlSection.GetPositionVariable(_POSITION1_VARIABLE)
            Case 2
                _variable = mdlSection.GetPositionVariable(_POSITION2_VARIABLE)
            Case Else
                Throw New ImmobilizationException(ImmobilizationExceptionType.InvalidVolumeIndex, _
                                                    New String() {"Index=" & volumeIndex.ToString, _
                                                                    "Valid range: 1-2"})
        End Select

        maxVolume = _variable.CalculateVolume(_mixLine.ToString & ExtraVolume.ToString)

        ExtraVolume = _minVolume + _maxVialDeadVolume
        minVolume = _variable.CalculateVolume(_mixLine.ToString & ExtraVolume.ToString)

        ' The swap keeps minVolume no greater than maxVolume, whatever order the two calculations
        ' return.
        If minVolume > maxVolume Then
            Dim tempVolume As Integer = minVolume
            minVolume = maxVolume
            maxVolume = tempVolume
        End If

        ' The lower bound is then raised to at least the configured minimum source volume, so it
        ' can end above maxVolume.
        If minVolume < _minSourceVolume Then
            minVolume = _minSourceVolume
        End If
    End Sub

    ''' <summary>
    ''' Returns the Mix template with Ratio, Pos1, Pos2, MixPos and Volume substituted. Through
    ''' ByRef it reports the final mix volume with dead volume included, each source's required
    ''' volume plus its overfill, and the mix position's overfill. volume is ByVal, so growing it
    ''' changes only the local copy.
    ''' </summary>
    Public Shared Function GetMethodLines( _
                ByVal position1Name As String, _
                ByVal position2Name As String, _
                ByVal mixPositionName As String, _
                ByVal volume As Integer, _
                ByVal ratio As Integer, _
                ByRef mixedVolume As Integer, _
                ByRef requiredVolume1 As Integer, _
                ByRef requiredVolume2 As Integer, _
                ByRef extraMixVolume As Integer) As String

        Dim minVolume1 As Integer
        Dim maxVolume1 As Integer
        Dim minVolume2 As Integer
        Dim NeedToReserveExtraMixVolume As Boolean = False
        Dim mdlSection As New MDLSection(_methodLines)

        Dim _mixPosition As MDLSectionPositionVariable = mdlSection.GetPositionVariable(_MIXPOSITION_VARIABLE)

        ' Dead volume is added first, so mixedVolume and every source calculation include it.
        volume = volume + _maxVialDeadVolume

        Dim component1Ratio As Integer = 100 - ratio
        mdlSection.AddVariable(_RATIO_VARIABLE, component1Ratio.ToString)
        mdlSection.AddVariable(_POSITION1_VARIABLE, position1Name)
        mdlSection.AddVariable(_POSITION2_VARIABLE, position2Name)
        mdlSection.AddVariable(_MIXPOSITION_VARIABLE, mixPositionName)

        Dim _mixLine As New StringBuilder
        _mixLine.Append(_RATIO_VARIABLE)
        _mixLine.Append("="c)
        _mixLine.Append(component1Ratio.ToString)
        _mixLine.Append(";")
        _mixLine.Append(_VOLUME_VARIABLE)
        _mixLine.Append("="c)

        Dim _variable As MDLSectionPositionVariable _
            = mdlSection.GetPositionVariable(_POSITION1_VARIABLE)
        CalculateSourceVolumeRange(1, ratio, minVolume1, maxVolume1)
        ' Repeats until source 1's computed volume reaches its lower bound. Each pass raises
        ' volume by at least 1, so the loop ends as long as the computed volume grows with the mix
        ' volume.
        While True
            requiredVolume1 = _variable.CalculateVolume(_mixLine.ToString & volume.ToString)
            If requiredVolume1 >= minVolume1 Then
                Exit While
            Else
                ' Grows the mix volume by the shortfall divided by component 1's share;
                ' System.Math.Max makes each pass add at least 1. Example: a shortfall of 6 at 70 %
                ' gives 6 / 0.7 = 8.57, rounded to 9.
                volume = volume + System.Math.Max(1, CType((minVolume1 - requiredVolume1) / (component1Ratio / 100.0), Integer))
            End If
        End While
        requiredVolume1 = requiredVolume1 + _variable.Overfill

        CalculateSourceVolumeRange(2, ratio, minVolume2, maxVolume1)
        _variable = mdlSection.GetPositionVariable(_POSITION2_VARIABLE)
        ' Source 2 grows the mix in the same way, scaled by ratio instead. If ratio is 0 the
        ' divisor is zero, and the conversion throws OverflowException.
        While True
            requiredVolume2 = _variable.CalculateVolume(_mixLine.ToString & volume.ToString)
            If requiredVolume2 >= minVolume2 Then
                Exit While
            Else
                volume = volume + System.Math.Max(1, CType((minVolume2 - requiredVolume2) / (ratio / 100.0), Integer))
                NeedToReserveExtraMixVolume = True
            End If
        End While
        requiredVolume2 = requiredVolume2 + _variable.Overfill

        ' Growing volume for source 2 makes source 1's earlier figure too small, so it is
        ' recomputed at the final volume and its overfill is added again.
        If NeedToReserveExtraMixVolume Then
            _variable = mdlSection.GetPositionVariable(_POSITION1_VARIABLE)
            requiredVolume1 = _variable.Overfill + _variable.CalculateVolume(_mixLine.ToString & volume.ToString)
        End If

        extraMixVolume = _mixPosition.Overfill
        mixedVolume = volume
        ' Volume is set only here, after the loops have settled its value, so the substituted
        ' lines use the final mix volume.
        mdlSection.AddVariable(_VOLUME_VARIABLE, volume.ToString)
        mdlSection.SubstituteVariables(True)
        Return mdlSection.MethodLines
    End Function

End Class
