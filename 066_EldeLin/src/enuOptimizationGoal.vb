' Optimization goals 0 to 2; enuEndingEquity is the default.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("C389389E-7C1E-45F2-B7F0-F9D0DE127F3D")> Public Enum enuOptimizationGoal
    enuEndingEquity
    enuMaxAvgAnnualROI_AvgAnnualMDD
    enuMaxTotalReturn_MDD
End Enum
