Option Explicit On
Option Strict On
Imports System
Imports System.Runtime.InteropServices

<Guid("133AE6C0-2CD8-4C29-9501-70EBC5C7587F")> _
Public Enum enuOptStatusFlag
  ''' <summary>
  ''' Each status is a separate bit and can be combined with Or, e.g. Running Or OK = 6.
  ''' </summary>
  enuOptStatusNone = 0
  enuOptStatusInvalidProfile = 1
  enuOptStatusRunning = 2
  enuOptStatusOK = 4
  enuOptStatusCompleted = 8
End Enum

<Guid("67051E41-C703-45cf-AC69-6D46B8B8CE3A")> _
Public Enum enuSupResPctMethod
  enuSRPercentDefault = 0
  enuSRPercentSMA52 = 1
  enuSRPercentAtr = 2
End Enum

Public Enum enuAnalyzeOptions
  ''' <summary>
  ''' These are single bits from 2 to 2048, combined with Or; the value 1 is not assigned. Example:
  ''' enuAnalyzeByStrategy Or enuUsePortfolio = 1152.
  ''' </summary>
  enuAnalyzeDefaults = 2
  enuAnalyzeStrategyDefaults = 4
  enuAnalyzeAutoAnalyzeParamDefaults = 8
  enuAnalyzeOptimizationIntelParamDefaults = 16
  enuAnalyzeTestData = 32
  enuStartAfterConditions = 64
  enuAnalyzeByStrategy = 128
  enuAnalyzeBySymbol = 256
  enuUseMaxTopStrategiesToKeep = 512
  enuUsePortfolio = 1024
  enuUseFocusList = 2048
End Enum

''' <summary>
''' FlagsAttribute makes ToString list combined names; 3 prints as the first two flags joined by a
''' comma.
''' </summary>
<Guid("28C98F90-B5FE-4934-96DA-F99B443CCB6B"), FlagsAttribute()> _
Public Enum enuCoreClientFlags
  enuCoreClientFlagNone = 0
  enuCoreClientFlagCanAddToStack = 1 '//Is allowed to add to the processing stack
  enuCoreClientFlagCanWaitForData = (1 << 1) '//Can accept async calls to the ValidateRTDataEnd function
  enuCoreClientFlagHidden = (1 << 2) '//Will not appear in the System menu
  enuCoreClientFlagRunAlways = (1 << 3) '//ProgressInit will be called, If False, ProgressInit msut be overiden and returns False
  enuCoreClientFlagAnalysisListener = (1 << 4) '//Has a listener to the analysis events
  enuCoreClientFlagDataListener = (1 << 5) '//Has a listener to the data events
  enuCoreClientFlagSaveConfiguration = (1 << 6)
End Enum

<Guid("674BBB39-C9D4-433C-9BD4-8133A24D7945")> _
Public Enum enuCoreClientType
    enuCoreClientCollector = 0
    enuCoreClientSystem
    enuCoreClientHTTPServer
End Enum
