''' <summary>
''' Exit codes of instrument processes that the instrument manager treats specially.
''' </summary>
Public Enum InstrumentExitCode
    ''' <summary>The process ended because the instrument restarted and closed its connections.</summary>
    InstrumentRestarted = 3
End Enum
