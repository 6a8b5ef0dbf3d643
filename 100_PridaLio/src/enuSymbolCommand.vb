Imports System.Runtime.InteropServices

''' <summary>
''' Bit flags for symbol processing, each member a distinct power of two from 1 to 16384, so members
''' combine with Or and are tested with And. For example, enuSymbolAnalyze Or enuSymbolRunStrategies
''' gives 32 + 64 = 96.
''' </summary>
<Guid("3A1B461F-B621-44C8-8ACA-95F12C7BB96F")> Public Enum enuSymbolCommand
    enuSymbolOnlyProcessIfExistingAsChart = 2 ^ 0
    enuInterpretSymbolAsCommand = 2 ^ 1
    enuSymbolCopyDataFields = 2 ^ 2
    enuSymbolDownloadDataOnDemand = 2 ^ 3 ' Added 10/10/06
    enuSymbolDownloadDataForced = 2 ^ 4
    enuSymbolAnalyze = 2 ^ 5
    enuSymbolRunStrategies = 2 ^ 6
    enuSymbolRunPatterns = 2 ^ 7
    enuSymbolAnalyzeForceBT = 2 ^ 8
    enuSymbolAnalyzeAsNeeded = 2 ^ 9
    enuSymbolCacheData = 2 ^ 10
    enuSymbolCalculateIndicatorColumns = 2 ^ 11
    enuSymbolCalculateEasyColumns = 2 ^ 12
    enuSymbolUpdateOptionChain = 2 ^ 13
    enuSymbolUpdateOptionModeledData = 2 ^ 14
End Enum
