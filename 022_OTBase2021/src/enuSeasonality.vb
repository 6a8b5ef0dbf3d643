' Holds fixed counts as enum members, such as LookBackYears = 15, rather than options to choose
' among.
Imports System.Runtime.InteropServices

<GuidAttribute("80c58122-cba2-4ad2-8a6d-b33f21bb85be")>
Public Enum enuSeasonality
    LookBackYears = 15
    DaysPerYear = 256
    MonthsPerYear = 12
    MinMoves = 4
    MinYears = 8
End Enum
