' Bit flags telling symbol processing what to do. Each is a distinct power of two from 1 to 32768,
' so they combine with Or; for example, analyze 32 plus run strategies 64 gives 96.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("3C882628-6FE8-4958-92B9-4E304AC0E64F")>
Public Enum enuSymbolCommand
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
	enuSymbolCalculateSystemColumns = 32768
End Enum
