' Declares the enumerations and two widget interfaces that the program's other code shares.
' Nothing here runs, so each value matters only through the numbers callers store and compare.
' Members with no explicit value count up from 0 in declaration order. Where several names share
' one number, converting that number back to a name may give either name.
Option Strict Off
Option Explicit On
' The types of Base2017.vb that EldeLin does not hold. The rest of Base2017.vb is EldeLin's copy and stays out of this build.

Public Enum enuTODOStatus
    ''' <summary>
    ''' Implicit values run from 0 to 4, and None is 0, the default of any unset field of this type.
    ''' </summary>
    enuTODOStatusNone
    enuTODOStatusPending
    enuTODOStatusRunning
    enuTODOStatusDone
    enuTODOStatusBatched
End Enum

Public Enum enuRTDataPopulation
    enuINETRT = 1
    enuM3 = 2
End Enum

''' <summary>
''' Value 3 has no name here, so a stored 3 is not a defined member.
''' </summary>
Public Enum enuNeuralNetInputData
    enuNeuralNetInputDataPrice = 1
    enuNeuralNetInputDataStrategies = 2
    enuNeuralNetInputSecurityEquity = 4
    enuNeuralNetInputOptionStrategies = 5
    enuNeuralNetInputSecurityBalance = 6
End Enum

Public Enum enuNeuralNetShift
    enuNeuralNetShiftNone = 0
    enuNeuralNetShiftVeryShort = 3
    enuNeuralNetShiftShort = 5
    enuNeuralNetShiftLong = 10
    enuNeuralNetShiftVeryLong = 20
    ''' <summary>
    ''' Maximum is another name for VeryLong, 20, so Enum.GetName or ToString on 20 may return
    ''' either name.
    ''' </summary>
    enuNeuralNetShiftMaximum = enuNeuralNetShiftVeryLong
End Enum

Public Enum enuNeuralNetTransferFunction
    enuNeuralNetTransferFunctionSigmoid = 1
    enuNeuralNetTransferFunctionHyperTan = 2

End Enum

Public Enum enuNeuralNetLearningRule
    enuNeuralNetLearningRuleDeltaRule = 1
    enuNeuralNetLearningRuleDeltaBarDelta = 2
End Enum

Public Enum enuOptimizeStep
    eNo_Optimization
    eOptimize_Just_Forward
    eOptimize_Full
End Enum

Public Enum enuOptWindowMode
    enuOptWindowModeExpanded = 1
    enuOptWindowModeSliced = 2
End Enum

Public Enum enuVTMode
    enuVTModeNone = 0
    enuVTModeSignal = 1
    enuVTModeStateMachine = 2
End Enum

''' <summary>
''' Each value is a distinct power of two, so a set of statistics fits in one Integer with Or:
''' NetProfit Or HitRate gives 1 Or 8 = 9. Without a Flags attribute, ToString on 9 prints 9, not
''' the names.
''' </summary>
Public Enum enuSessionStatistics
    enuSessionStatisticsNetProfit = 1
    enuAPR = 2
    enuSessionStatisticsAvgGainLoss = 4
    enuSessionStatisticsHitRate = 8
    enuSessionStatisticsNetLongProfit = 16
    enuSessionStatisticsNetShortProfit = 32
    enuSessionStatisticsLongHitRate = 64
    enuSessionStatisticsShortHitRate = 128
    enuSessionStatisticsDaysInMarket = 256
    enuSessionStatisticsAvgNetLongPerTrade = 512
    enuSessionStatisticsAvgNetShortPerTrade = 1024
    enuSessionStatisticsDifferential = 2048
End Enum

Public Enum enuLogLevel
    enuLogLevelNone
    enuLogLevel1
    enuLogLevel2
    enuLogLevel3
    enuLogLevel4
    enuLogLevelAll
End Enum

Public Enum enuSymbolDataField
    enuDatafieldOpen = 0
    enuDatafieldHigh = 1
    enuDatafieldLow = 2
    enuDatafieldClose = 3
    enuDatafieldPrevClose = 4
    enuDatafieldVolume = 5
    enuDatafieldOpenInt = 6
    enuDatafieldNet = 7
    enuDatafieldNetPct = 8
End Enum

''' <summary>
''' Numbers match enuSymbolDataField for the same field: Open 0 through Close 3, Volume 5 and
''' OpenInt 6. Value 4, which is PrevClose there, is skipped here.
''' </summary>
Public Enum enuOptionPriceType
    enuPriceOptionOpen = 0
    enuPriceOptionHigh = 1
    enuPriceOptionLow = 2
    enuPriceOptionClose = 3
    enuPriceOptionVolume = 5
    enuPriceOptionOpenInt = 6
End Enum

Public Enum enuInstanceType
    enuInstanceTypeMDI = 1
    enuInstanceTypeNotebook = 2
End Enum

Public Enum enuCloneType
    enuCloneTypeAllData = 0
    enuCloneTypeNoData = 1
    enuCloneTypeMissingDataOnly = 2
End Enum

Public Enum enuNonOptimStrategy
    enuNonOptimStrategyAlways = 1
    enuNonOptimStrategyIfProfitLong = 2
    enuNonOptimStrategyIfProfitShort = 3
End Enum

''' <summary>
''' Derived shares 0 with TimeFrame and Last shares 3 with Currency, so the range TimeFrame to Last
''' spans 0 to 3 and leaves out Server at -1.
''' </summary>
Public Enum enuSource
    enuSourceServer = -1
    enuSourceTimeFrame = 0
    enuSourceDerived = 0 'added to capture old references...
    enuSourceRealTime = 1
    enuSourceSwap = 2
    enuSourceCurrency = 3
    enuSourceLast = 3
End Enum

Public Enum enuProjection
    enuProjectionAhead = 1
    enuProjectionBack = 2
End Enum

Public Enum enuSignalPrecedence
    enuOneCrossPerSignal
    enuInclusivePrecedence
    enuExclusivePrecedence
End Enum

''' <summary>
''' The sign runs against the direction: UP is -1 and Down is 1.
''' </summary>
Public Enum enuPrediction
    enuPredictionUP = -1
    enuPredictionNone = 0
    enuPredictionDown = 1
End Enum

Public Enum enuChartScrollMode
    enuChartScrollNone = 0
    enuChartScrollLeft = 1
    enuChartScrollRight = 2
End Enum

Public Interface IWidgetPosDimension
    Property Left() As Object
    Property Top() As Object
    Property Right() As Object
    Property Bottom() As Object
End Interface

Public Interface IOTWidget
    Inherits IWidgetPosDimension

    Property Name() As String
    Property Values(ByVal nIndex As Integer) As Object
    ReadOnly Property ValuesCount() As Integer
End Interface

Public Enum enuCrossEventCategory
    enuCrossEventCategoryDefault
    enuCrossEventCategoryPrice
    enuCrossEventCategoryStudy
    enuCrossEventCategoryTradingSystem
    enuCrossEventCategoryCOT
    enuCrossEventCategoryHi
    enuCrossEventCategoryLo
    enuCrossEventCategoryNetLong
End Enum

Public Enum enuScanResult
    enuScanResultPostitive = 1
    enuScanResultNegative = 2
End Enum

Public Enum enuSymbolListFilter
    enuSymbolListFilterSector = 0
    enuSymbolListFilterGroup = 1
    enuSymbolListFilterIndex = 2
End Enum
