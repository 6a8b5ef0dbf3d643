' Floating period lengths for seasonality, from yearly 0 down to daily 4.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("1C301184-ABB9-4EE4-B2FF-72B3A93F31DE")>
Public Enum enuSeasonalityFloatingPeriod
    enuYearly = 0
    enuQuarterly = 1
    enuMonthly = 2
    enuWeekly = 3
    enuDaily = 4
End Enum
