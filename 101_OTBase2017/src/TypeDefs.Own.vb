' The types of TypeDefs.vb that EldeLin does not hold. The rest of TypeDefs.vb is EldeLin's copy and stays out of this build.

Public Enum enuAnalysisMode
    enuAnalyze = 1
    enuCacheData
    enuIndicatorColumns
    enuEasyColumns
    enuSystemColumns
    enuOptionChainData
    enuRunPatterns
    enuTradePlans
    enuRunStrategies
    enuRunVoteline
    enuScanLists
    enuPortfolio
End Enum

Public Enum enuAScanRangeDirections
    [Both] = 0
    ASLongs
    AsShorts
End Enum

<Flags()> Public Enum enuBaseCalcSimulationKeys
    enuArrayPointer = 1
    enuArraySecondScalar
    enuArrayTMA
    enuSimulationID
    enuChartFolder
    enuModelName
    enuCallstack
    enuMASubtype
    enuLastRunDate
End Enum

''' : This enumeration indicates the SubGroups of all the existing calculations. From caclulations, back test,
''' : forwad test and other misc list used in any way by the OT program.
<Flags()> Public Enum enuBaseCalcType
    [Date] = 0
    Calc1
    Calc2
    Calc3
    enuVoteLine
    enuGroupTradeLine
    enuGroupSqueezeLine
    enuGroupEngineLine
    enuGroupPrimeLine
    enuFIMATrend
    enuCombVoteLine
    enuATRLine
    enuMAConvergeLine
    enuBetaLine
    enuBBSqueeze
End Enum

''' : Obsolete Back Test2k and earlier - VBA -> VBB takes alse these values
Public Enum enuBackTestType
    btLong = 1
    btShort
    btBoth
End Enum

<Flags()> _
Public Enum enuColorAttributes
    ColorTransparent = &HFF000000
    ColorChartCandle = &HFE000000
    ColorChartGrid = &HFD000000
    ColorWidgetSelected = &HFC000000
End Enum

<Flags()> _
Public Enum enuCommandLineOption
    enuUnknown = 1
    enuMetaTrader = 2
    enuVBBTest = 4
    enuVBITest = 8
    enuRefresh = 16
    enuTestManagerAllPeriods = 32
    enuOutputvba = 64
    enuOutputCcc = 128
End Enum

<Flags()> _
Public Enum enuVoteType
    enuLongVote
    enuShortVote
    enuNoVote
    enuSystemStopped
    enuFilterVeto
End Enum

Public Enum enuParameterUses
    'These values represent the flags stored on the Systems table for each parameter
    enuParamUseNotUsed = 0
    enuParamUseReserved1 = 1
    enuParamUsePositionEntry = 2
    enuParamUseStopEntry = 4
    enuParamUseStopReversingEntry = 8
    enuParamUseSystemReversing = 16
    enuParamUseRsvd6 = 32
    enuParamUseRsvd7 = 64
    enuParamUsePositionEntryPricePair = 128
    enuParamUseStopEntryPricePair = 256
    enuParamUseStopReversingPricePair = 512
    enuParamUsePositionEntrySigma = 1024
    enuParamUseStopEntrySigma = 2048
    enuParamUseStopReversingSigma = 4096
        enuParamUsePositionEntryPullbackPoints = 8192
        enuParamUsePositionEntryPullbackPct = 16384
        enuParamUseStopEntryPullbackPoints = 32768
        enuParamUseStopEntryPullbackPct = 65536
        enuParamUseStopReversingPullbackPoints = 131072  
        enuParamUseStopReversingPullbackPct = 262144
End Enum

Public Enum enuFTScanType
    enuFTScanTypePoint
    enuFTScanTypeWindow
End Enum

Public Enum enuChartAttributeType
    enuChartAttributeTypeDefault
    enuChartAttributeTypeBar
    enuChartAttributeTypeBarHL
    enuChartAttributeTypeCandleBorder
    enuChartAttributeTypeCandleFillDark
    enuChartAttributeTypeCandleFillLight


    enuChartAttributeTypeVolumeBorder
    enuChartAttributeTypeVolumeFill
    enuChartAttributeTypePattern
    enuChartAttributeTypeMAConverge
    enuChartAttributeTypePivotLine
    enuChartAttributeTypeGannSwingLine
    enuChartAttributeTypeZigZagLine
    enuChartAttributeTypeStopsLine
    enuChartAttributeTypeStopsMark
    enuChartAttributeTypeTradeLine
    enuChartAttributeTypeTradeMark
    enuChartAttributeTypeSystemLine
    enuChartAttributeTypeSystemMark
    enuChartAttributeTypePatternStopLine
    enuChartAttributeTypePatternStopMark
    enuChartAttributeTypeTargetLine
    enuChartAttributeTypeTargetMark
    enuChartAttributeTypeScope
    enuChartAttributeTypeTrendLine
    enuChartAttributeTypeFibTrendLine
    enuChartAttributeTypeExitVeto

    enuChartAttributeTypeComposite


    enuChartAttributeTypeStudyLine
    enuChartAttributeTypeStudyStick
    enuChartAttributeTypeStudyFillPositive
    enuChartAttributeTypeStudyFillNegative
    enuChartAttributeTypeStudyOverbought
    enuChartAttributeTypeStudyOversold
    enuChartAttributeTypeStudyBand2Lines
    enuChartAttributeTypeStudyBand2Fill
    enuChartAttributeTypeStudyBand3Lines
    enuChartAttributeTypeStudyBand3Fill
    enuChartAttributeTypeStudyBand3FillTriangular


    enuChartAttributeTypeFilterPositive
    enuChartAttributeTypeFilterNegative
    enuChartAttributeTypeFilterNeutral

    enuChartAttributeTypeRuleArrowPositive
    enuChartAttributeTypeRuleArrowNegative
    enuChartAttributeTypeRuleArrowNeutral
    enuChartAttributeTypeRuleNonArrowPositive
    enuChartAttributeTypeRuleNonArrowNegative
    enuChartAttributeTypeRuleNonArrowNeutral

    enuChartAttributeTypeVoteLine
    enuChartAttributeTypeSystemLine2
    enuChartAttributeTypeStudyLine2
    enuChartAttributeTypeNeutralLines
    enuChartAttributeTypeCommentLines
    enuChartAttributeTypeEnvelopes
    enuChartAttributeTypeVoteMeter

    enuChartAttributeTypeMouseDate
End Enum

Public Enum enuChartDataDisplayMode
    enuChartDataDisplayBar
    enuChartDataDisplayCandle
End Enum

Public Enum enuMarkType
    None = 0
    RedLong
    GreenLong
    RedExit
    BlueLong
    CyanExit
End Enum

<Flags()> _
Public Enum enuCheckExistResults
    cexSuccess = 0
    cexNotExist
    cexClassNotExist
    cexClassNotExistsButInParent
    cexModuleNotExist
    cexModuleNotExistButInParent
    cexColorChartNotExist
    cexColorChartNotExistButInParent
    cexFunctionalCannotFind
    cexModuleMatchFoundBySig
End Enum

Public Enum enuAlertType
    nAlertEventAdvice = &H30000000
    nAlertTypeEventDivident = &H40000000
    nAlertTypeEventExDiv = &H50000000
    nAlertTypeEventSplits = &H60000000
    nAlertTypeEventNews = &H70000000
    ' nAlertTypeCustomAlerts does not need to give the group of event this field is filled with information on the alert. Either the PrimaryMessage Alert Pattern or the System Name
    nAlertTypeCustomAlerts = &H80000000
End Enum

''' : Possible values for enuFields flags (Only for options flag)
<Flags()> Public Enum enuFieldClass
    enuGeneral = 1
    enuOptions = 2
End Enum

Public Enum enuAggrCalcType
    enuStandardDeviation = 0
    enuAverage = 1
End Enum

''' : We need to filter by periodicity the columns so they get calculated only in a After the Simulation
''' : period is changed from basic params or Lab. The Columns added are more users friendly and easy to handle
''' : in OT these are simple code modelings of arrays and the facility for adding new items to it
''' : this are -1 based, the above item represent an option which will start in zero
''' : This is all the OT variables and non colums which are not list like tables.
''' : This is the [Number of Periodicitys] * [Number of Compressions(Supported also)]
Public Enum enuAvailablePeriodicity
    enuAvailablePeriodicityInvalid = -1
    enuAvailablePeriodicityEOD
    enuAvailablePeriodicityEOW
    enuAvailablePeriodicityEOM
    enuAvailablePeriodicityHourly
    enuAvailablePeriodicityEODTick
End Enum

Public Enum enuFTStatisticType
    enuFTAsGordon
End Enum

Public Enum enuBitmapDirection
    enuBitmapDirectionHorizontal
    enuBitmapDirectionVertical
    enuBitmapDirectionBoth
End Enum

Public Enum enuPalette
    enuPaletteClassic = 0
    enuPaletteCustom1
    enuPaletteCustom2
    enuPaletteCustom3
End Enum

<Flags()> _
Public Enum enuGeneratedTradeObjectType
    enuGeneratedTradeObjectTypePattern = 1
    enuGeneratedTradeObjectTypeTrendLine = 2
    enuGeneratedTradeObjectTypeSignal = 4
    enuGeneratedTradeObjectTypeSystemLine = 8
End Enum

Public Enum enuHotspotLevel
    enuHotspotLevelNone = 0
    enuHotspotLevelTopEnd = 1
End Enum

Public Enum enuAlertSubType
    enuAlertSubTypeCustom = 0
    enuAlertSubTypeNews
    enuAlertSubTypeDonReport
    enuAlertSubTypeMarketExtremes
End Enum
