' Chart color schemes numbered 1 to 7, with no zero member.
Imports System.Runtime.InteropServices

''' <summary>
''' Chart's colors
''' </summary>
<Guid("9B024D06-E329-4B01-8434-2CCD947C3799")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal = 2
    enuChartColorSchemeGrey = 3
    enuChartColorSchemeReversed = 4
    enuChartColorSchemeClasssicOT = 5
    enuChartColorSchemeBlackWhite = 6
    enuChartColorSchemeDark = 7
    ''' <summary>
    ''' Last shares the value 7 with Dark, the highest scheme.
    ''' </summary>
    enuChartColorLast = 7
End Enum
