' Enumerates four failure kinds with fixed codes zero to three.
#Region " ENUMS "

Public Enum DipCheckExceptionType
    FailedToGenerateCommando = 0
    FailedToGetDetectorRowRange = 1
    AdScansTooHigh = 2
    IncorrectAdRowWidth = 3
End Enum

#End Region
