' Result codes for a filtering step, from success to a missing data table.
Option Strict On
Option Explicit On

Public Enum FilterStatus
    SUCCESS
    FAILURE
    MISSING_DATA
    NO_DATA_TABLE
End Enum
