''' <summary>
''' Carries one temperature reading for event handlers: the set point, the measured value, and two
''' flags for whether the temperature is stable and whether temperature control is on. All four
''' values are fixed by the constructor and exposed through read-only properties, so a handler
''' cannot change them.
''' </summary>
Public Class AnalysisTemperatureEventArgs
    Inherits EventArgs

    Private _referenceTemperature As Single
    Private _actualTemperarture As Single
    Private _stabileTemperature As Boolean
    Private _temperatureControlActive As Boolean

    Public ReadOnly Property ReferenceTemperature() As Single
        Get
            Return _referenceTemperature
        End Get
    End Property

    Public ReadOnly Property ActualTemperature() As Single
        Get
            Return _actualTemperarture
        End Get
    End Property

    Public ReadOnly Property StabileTemperature() As Boolean
        Get
            Return _stabileTemperature
        End Get
    End Property

    Public ReadOnly Property TemperatureControlActive() As Boolean
        Get
            Return _temperatureControlActive
        End Get
    End Property

    ''' <summary>
    ''' Friend, so only code in this assembly can create these arguments; the four values are stored
    ''' exactly as passed, without checks.
    ''' </summary>
    Friend Sub New(ByVal referenceTemperature As Single, ByVal actualTemperarture As Single, ByVal stabileTemperature As Boolean, ByVal temperatureControlActive As Boolean)
        _referenceTemperature = referenceTemperature
        _actualTemperarture = actualTemperarture
        _stabileTemperature = stabileTemperature
        _temperatureControlActive = temperatureControlActive
    End Sub

End Class
