Imports System.Runtime.InteropServices

''' <summary>
''' Every member is a separate bit from &amp;H1 to &amp;H8000, so commands combine with Or and are
''' tested with And. The next free bit is &amp;H10000.
''' </summary>
<Guid("0A2A5DBB-1FC2-4729-81DC-A3091F819C8C")>
Public Enum enuSymbolCommand
    ''' <summary>
    ''' would be applied to the process if the symbol exiss as a chart
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolOnlyProcessIfExistingAsChart = &H1

    ''' <summary>
    ''' Interprets the symbol text as command
    ''' </summary>
    ''' <remarks></remarks>
    enuInterpretSymbolAsCommand = &H2
    ''' <summary>
    ''' copies the fundamental data to other products if the symbol belongs to a composite.
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolCopyDataFields = &H4
    ''' <summary>
    ''' If old, downloads data for the symbol
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolDownloadDataOnDemand = &H8
    ''' <summary>
    ''' Forces data to be downloaded
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolDownloadDataForced = &H10

    ''' <summary>
    ''' Forces the analysis to be run for the symbol
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolAnalyze = &H20

    ''' <summary>
    ''' Forces the strategies to be run for the symbol
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolRunStrategies = &H40

    ''' <summary>
    ''' Forces the patterns to be run for the symbol
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolRunPatterns = &H80

    ''' <summary>
    ''' Forces the analysis to be run for the symbol
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolAnalyzeForceBT = &H100

    ''' <summary>
    ''' Forces the analysis to be run only if data has beenupdated
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolAnalyzeAsNeeded = &H200

    ''' <summary>
    ''' caching command
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolCacheData = &H400

    ''' <summary>
    ''' Recalculates the Indicator Columns Only
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolCalculateIndicatorColumns = &H800

    ''' <summary>
    ''' Recalculates the Easy Columns Only
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolCalculateEasyColumns = &H1000

    ''' <summary>
    ''' Updates the option chain data
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolUpdateOptionChain = &H2000

    ''' <summary>
    ''' Updates the option modeled data
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolUpdateOptionModeledData = &H4000

    ''' <summary>
    ''' Calculates the columns of a system
    ''' </summary>
    ''' <remarks></remarks>
    enuSymbolCalculateSystemColumns = &H8000

End Enum

''' <summary>
''' Implicit values are enuPortfolio 0, enuSymbolList 1 and enuSymbol 2.
''' </summary>
<Guid("776B3676-360E-4B3D-8604-430E486EB62B")>
Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList
    enuSymbol
End Enum

''' <summary>
''' This enum codifies the order of test priority in the symbol processing queue.
''' Stuff that is higher up should not have to wait
''' </summary>
''' <remarks></remarks>
<Guid("5A63912B-F7FD-47C7-AFCF-E902A4717D5B")>
Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' Symbol which has been charted and needs to get a pending ruleset indication from the server
    ''' Highest priority as the chart waits for the information
    ''' </summary>
    enuPriorityChart = 0

    ''' <summary>
    ''' Symbol for which a whatif button press has lead to a pending signal request
    ''' </summary>
    enuPriorityManualTest = 1

    ''' <summary>
    ''' Symbol which has to be looked at for open trade analysis
    ''' </summary>
    enuPriorityTrain = 2

    ''' <summary>
    ''' Symbol which is in the bulk list and which had a pending signal
    ''' </summary>
    enuPriorityBulkChartPendingSignal = 3
    ''' <summary>
    ''' These undocumented bulk levels keep the value order shown. By the enum summary a lower value
    ''' is served earlier, so 3 comes before 4 and 9 comes last.
    ''' </summary>
    enuPriorityBulkChartOpenTrade = 4
    enuPriorityBulkPendingSignal = 5
    enuPriorityBulkOpenTrade = 6
    enuPriorityBulkChartNoPendingSignal = 7
    enuPriorityBulkNewSignal = 8
    ''' <summary>
    ''' Symbol which is in the bulk list
    ''' </summary>
    enuPriorityBulk = 9
End Enum

<Guid("80CA78BF-C5DC-4E00-B947-9BB4760EBAE9")>
Public Enum enuSymbolType
    ''' <summary>
    ''' enuSymbolTypeInvalid (-1) and enuSymbolTypeNotSet (0) are distinct codes. A
    ''' default-initialised value reads as NotSet, not Invalid.
    ''' </summary>
    enuSymbolTypeInvalid = -1
    enuSymbolTypeNotSet = 0
    enuSymbolTypeStock = 1
    enuSymbolTypeGroup = 2
    enuSymbolTypeIndex = 3
    enuSymbolTypeStockSpread = 4
    enuSymbolTypeCommodity = 5
    enuSymbolTypeFuture = 6
    enuSymbolTypeFutureSpread = 7
    enuSymbolTypeFund = 8
    enuSymbolTypeComposite = 9
    enuSymbolTypeOption = 10
    enuSymbolTypeForex = 11
    enuSymbolTypeForexBase = 12
    ''' <summary>
    ''' enuSymbolTypeOptionableEquity and its V2 form are separate codes, 13 and 14, and a check for
    ''' one does not match the other.
    ''' </summary>
    enuSymbolTypeOptionableEquity = 13
    enuSymbolTypeOptionableEquityV2 = 14
End Enum
