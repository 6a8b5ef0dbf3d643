' Ranks symbol test requests 0 to 9, from chart and manual tests through training to the bulk
' variants, with enuPriorityBulk last.
Imports System.Runtime.InteropServices

<Guid("A47D0588-E9D8-4C53-8A26-DB386EE9DC6E")> Public Enum enuSymbolTestPriority
  enuPriorityChart = 0
  enuPriorityManualTest = 1
  enuPriorityTrain = 2
  enuPriorityBulkChartPendingSignal = 3
  enuPriorityBulkChartOpenTrade = 4
  enuPriorityBulkPendingSignal = 5
  enuPriorityBulkOpenTrade = 6
  enuPriorityBulkChartNoPendingSignal = 7
  enuPriorityBulkNewSignal = 8
  enuPriorityBulk = 9
End Enum
