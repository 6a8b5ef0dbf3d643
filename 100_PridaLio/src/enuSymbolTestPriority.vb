Imports System.Runtime.InteropServices

''' <summary>
''' Ranks the reasons a symbol is tested with consecutive values 0 to 9, running from chart and
''' manual tests through the bulk cases.
''' </summary>
<Guid("75643D5B-0960-4F06-8DED-8670CFC50624")> Public Enum enuSymbolTestPriority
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
