' Declares COM-visible enums for the price basis of a calculation and an optimization goal.
Imports System.Runtime.InteropServices

<GuidAttribute("C5862F1C-F19E-4719-A542-22CBF9AC0FE5")>
Public Enum enuNTBCalcPrice As Integer
    ''' <summary>
    ''' Zero is taken by enuInvalid, so the valid members run from 1 to 3.
    ''' </summary>
    enuInvalid = 0
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum

<GuidAttribute("681DC570-494D-4E69-966A-45067B840637")>
Public Enum enuOptimizationGoal
    enuEndingEquity
    enuMaxAvgAnnualROI_AvgAnnualMDD
    enuMaxTotalReturn_MDD
End Enum
