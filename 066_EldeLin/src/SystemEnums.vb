Imports System.Runtime.InteropServices

''' <summary>
''' Values start at 1, so a zero or default value names no recalculation level. enuRecalcChartAll is
''' the highest, at 3.
''' </summary>
<Guid("2193DE48-D084-450B-8040-D921493E8BE5")> _
Public Enum enuRecalcChart
    ''' <summary>
    ''' Only system plot has to be recalculated
    ''' </summary>
    enuRecalcChartSystemPlot = 1
    ''' <summary>
    ''' Only refresh the display chart has to be recalculated (scaling, etc)
    ''' </summary>
    enuRecalcChartRefresh = 2
    ''' <summary>
    ''' Full chart recalculation is needed
    ''' </summary>
    enuRecalcChartAll = 3
End Enum

<Guid("9E6AE322-DD7C-46E8-83B8-3FF5F8A2E4F2")> _
Public Enum enuSectorPlacement
    enuAuto = 0
    enuMaxRows = 1
    enuMaxCols = 2
End Enum

<Guid("081D98FC-27BE-48AE-A7FA-3EC73F271571")> _
Public Enum enuSystemClass
    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage = 1
    enuSystemClassTrend = 2
    enuSystemClassPattern = 3
    enuSystemClassDivergence = 4
End Enum
