' Schemes run from Custom = 1 up to Dark = 7, and enuChartColorLast is also 7, so it aliases Dark
' as the upper bound.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("EB445D03-D7A1-4C78-819F-9B05CB64D9A5")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    enuChartColorSchemeDark
    enuChartColorLast = 7
End Enum
