' What to recalculate; All (3) equals SystemPlot (1) Or Refresh (2).
Imports System.Runtime.InteropServices

<Guid("982E6DAE-F03A-44A3-AFED-1B29C435FB1D")> Public Enum enuRecalcChart
  enuRecalcChartSystemPlot = 1
  enuRecalcChartRefresh = 2
  enuRecalcChartAll = 3
End Enum
