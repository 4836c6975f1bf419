Imports Solrato.ExceptionManagement
Imports Solrato.Framework

''' <summary>
''' This class store information about any System Initiation Exception occured.
''' </summary>
Public Class SystemInitiationException
    Inherits SolratoException

    ''' <summary>
    ''' Stays -1 unless the constructor that takes an instrument exit code is used, so -1 means
    ''' no exit code came with this error.
    ''' </summary>
    Private _instrumentExitCode As Integer = -1

    ''' <summary>
    ''' Gets the error type
    ''' </summary>
    ''' <value>Error type</value>
    ''' <remarks>
    ''' It matches types from SystemInitiationExceptionType.
    ''' </remarks>
    Public Overloads ReadOnly Property Type() As SystemInitiationExceptionType
        Get
            ' The base type keeps the error type as its enum name text (set from type.ToString
            ' in every constructor), and it is parsed back here ignoring case. Text that is no
            ' member name makes Enum.Parse throw ArgumentException.
            Return CType([Enum].Parse(GetType(SystemInitiationExceptionType), MyBase.Type, True), SystemInitiationExceptionType)
        End Get
    End Property

    ''' <summary>
    ''' Gets the instrument exit code or -1 if not availible for the Exception.
    ''' </summary>
    ''' <value>Instrument exit code or -1.</value>
    Public ReadOnly Property ExitCode() As Integer
        Get
            Return _instrumentExitCode
        End Get
    End Property

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="type">Error type</param>
    ''' <remarks>
    ''' Internal only.
    ''' </remarks>
    Friend Sub New(ByVal type As SystemInitiationExceptionType)
        MyBase.New(type.ToString)
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="type">Error type</param>
    ''' <param name="instrumentExitCode">Instrument exit code or -1 if not availible</param>
    ''' <remarks>
    ''' Internal only.
    ''' </remarks>
    Friend Sub New(ByVal type As SystemInitiationExceptionType, ByVal instrumentExitCode As Integer)
        ' The decoded code is passed as the message argument and the raw code goes into the
        ' inner InstrumentException, so both forms travel with the error.
        MyBase.New(type.ToString, New String() {DecodeExitCode(instrumentExitCode)}, New InstrumentException(instrumentExitCode))
        _instrumentExitCode = instrumentExitCode
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="type">Error type</param>
    ''' <param name="exception">Inner Exception</param>
    Public Sub New(ByVal type As SystemInitiationExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    ''' <summary>
    ''' Decode the Instrument Exit Code.
    ''' </summary>
    ''' <param name="exitCode">Instrument exit code</param>
    ''' <returns>The exit code as high byte and low byte separated by a colon</returns>
    Private Shared Function DecodeExitCode(ByVal exitCode As Integer) As String
        ' High byte and low byte of the code, for example 1281 gives "5:1". For negative
        ' codes, integer division truncates toward zero and Mod keeps the sign, so -1 gives
        ' "0:-1".
        Return String.Format("{0}:{1}", exitCode \ 256, exitCode Mod 256)
    End Function

End Class
