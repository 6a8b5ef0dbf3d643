' Bit flags for work done on a symbol, each a distinct power of two from 1 to 16384, so requests
' combine with Or and are tested with And.
Imports System.Runtime.InteropServices

<Guid("E58A9960-950C-450D-BB8A-7F1337B3626C")> Public Enum enuSymbolCommand
  enuSymbolOnlyProcessIfExistingAsChart = 1
  enuInterpretSymbolAsCommand = 2
  enuSymbolCopyDataFields = 4
  enuSymbolDownloadDataOnDemand = 8
  enuSymbolDownloadDataForced = 16
  enuSymbolAnalyze = 32
  enuSymbolRunStrategies = 64
  enuSymbolRunPatterns = 128
  enuSymbolAnalyzeForceBT = 256
  enuSymbolAnalyzeAsNeeded = 512
  enuSymbolCacheData = 1024
  enuSymbolCalculateIndicatorColumns = 2048
  enuSymbolCalculateEasyColumns = 4096
  enuSymbolUpdateOptionChain = 8192
  enuSymbolUpdateOptionModeledData = 16384
End Enum
