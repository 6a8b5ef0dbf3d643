' Enumerations of numeric codes: symbol processing commands and sources, test priorities, symbol
' types, system and plot settings, targets, text layout flags, trendline properties, script
' compile scopes and script kinds. Most members take implicit values, counting up by one from the
' previous member (or from 0 for the first), so inserting or reordering a member renumbers
' everything after it. Each type carries a fixed Guid attribute, which keeps its identity stable
' when it is exposed through COM interop.
Imports System.Runtime.InteropServices

#Region "Enums"

''' <summary>
''' Bit flags: each member is a distinct power of two, so members combine with Or and are tested
''' with And. For example, enuSymbolAnalyze Or enuSymbolRunStrategies = 32 + 64 = 96, and (96 And
''' enuSymbolRunPatterns) = 0 shows that patterns were not requested.
''' </summary>
<Guid("A08F1761-CD1D-4250-A8D9-C1BB64855484")> Public Enum enuSymbolCommand
    enuSymbolOnlyProcessIfExistingAsChart = 2 ^ 0
    enuInterpretSymbolAsCommand = 2 ^ 1
    enuSymbolCopyDataFields = 2 ^ 2
    enuSymbolDownloadDataOnDemand = 2 ^ 3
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

<Guid("6FD1D1D6-2445-4A6A-BD53-24AC74EC0D95")> Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList
    enuSymbol
End Enum

''' <summary>
''' Values follow declaration order, from enuPriorityChart = 0 to enuPriorityBulk = 9, so any
''' comparison on these values depends on this order.
''' </summary>
<Guid("B2DB8F18-ACC7-41BB-A17A-6C8439420224")> Public Enum enuSymbolTestPriority
    enuPriorityChart = 0
    enuPriorityManualTest
    enuPriorityTrain
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk
End Enum

''' <summary>
''' No member has the value 0, so a field left at its default of zero matches no named type.
''' Counting starts at enuSymbolTypeStock = 1, which makes enuSymbolTypeOptionableEquityV2 = 14.
''' </summary>
<Guid("180BC641-80A5-4A89-BC7B-B9CFE6F2DC7F")> Public Enum enuSymbolType
    enuSymbolTypeInvalid = -1
    enuSymbolTypeStock = 1
    enuSymbolTypeGroup
    enuSymbolTypeIndex
    enuSymbolTypeStockSpread
    enuSymbolTypeCommodity
    enuSymbolTypeFuture
    enuSymbolTypeFutureSpread
    enuSymbolTypeFund
    enuSymbolTypeComposite
    enuSymbolTypeOption
    enuSymbolTypeForex
    enuSymbolTypeForexBase
    enuSymbolTypeOptionableEquity
    enuSymbolTypeOptionableEquityV2
End Enum

<Guid("37502477-A32F-40EA-96DD-4B5A8432CA42")> Public Enum enuSystemClass
    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum

<Guid("0FA42466-98AB-4FEC-A0C5-4AB3496D69AA")> Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum

''' <summary>
''' enuSystemPlotTypeNone sits at -1, below the three plotting modes 0 to 2.
''' </summary>
<Guid("FB05374B-47FD-4A2E-A6A2-F2E3A2D81CC1")> Public Enum enuSystemPlotType
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull = 0
    enuSystemPlotTypeAnnotation = 1
    enuSystemPlotTypeBoth = 2
End Enum

<Guid("2231FBE1-074C-4C88-B278-5FD8DCCADEC6")> Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum

<Guid("5FAD09C0-9778-4D59-A325-14AE5A5BE0B4")> Public Enum enuTargetMethod
    enuTargetFibonacci = 0
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum

<Guid("C43B0E53-ADD1-4121-AFD7-D7F44B94652E")> Public Enum enuTargetMode
    enuNone = 0
    enuLong = 1
    enuShort
    enuAuto
End Enum

<Guid("F15A0592-A126-4F0D-9238-B7027B02F38A")> Public Enum enuTerm
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium
    enuTermLong
End Enum

<Guid("0B56C509-FF3E-496A-85E4-7C7C886596F7")> Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating = 0
    enuTestPeriodTypeFixed
End Enum

''' <summary>
''' Horizontal, vertical and update-position parts are meant to be combined with Or. Left, Top and
''' NoUpdateCP all equal 0, so And cannot detect them; they are simply the absence of the other
''' bits. For example, Center Or Bottom = 6 Or 8 = 14.
''' </summary>
<Guid("37AE184F-069E-4F0C-ADCC-01A6F7D158F8")> Public Enum enuTextAlign
    enuTextAlignLeft = 0
    enuTextAlignRight = 2
    enuTextAlignCenter = 6
    enuTextAlignTop = 0
    enuTextAlignBottom = 8
    ''' <summary>
    ''' 24 includes the bit 8 used by enuTextAlignBottom, so a test such as (x And 8) &lt;&gt; 0 is
    ''' also true for baseline alignment.
    ''' </summary>
    enuTextAlignBaseLine = 24
    enuTextAlignNoUpdateCP = 0
    enuTextAlignUpdateCP = 1
End Enum

''' <summary>
''' Flags combined with Or. Several named members are unions of others: RightBottom &amp;HA = Right
''' &amp;H2 Or Bottom &amp;H8, and Center &amp;H5 = HCenter &amp;H1 Or VCenter &amp;H4. Left, Top
''' and LeftTop are all zero.
''' </summary>
<Guid("C3B91E41-871F-4D19-83FD-FCE75EE8913D")> Public Enum enuTextFormat
    enuTextFormatLeftTop = &H0
    enuTextFormatLeftBottom = &H8
    enuTextFormatLeft = &H0
    enuTextFormatTop = &H0
    enuTextFormatRightTop = &H2
    enuTextFormatRightBottom = &HA
    enuTextFormatRight = &H2
    enuTextFormatBottom = &H8
    enuTextFormatHCenter = &H1
    enuTextFormatVCenter = &H4
    enuTextFormatCenter = &H5
    enuTextFormatWordBreak = &H10
    enuTextFormatSingleLine = &H20
    enuTextFormatExpandTabs = &H40
    enuTextFormatTabStop = &H80
    enuTextFormatNoClip = &H100
    enuTextFormatExternalLeading = &H200
    enuTextFormatCalcRect = &H400
    enuTextFormatNoPrefix = &H800
    enuTextFormatPathEllipsis = &H4000
    enuTextFormatEndEllipsis = &H8000
    enuTextFormatWordEllipsis = &H40000
End Enum

<Guid("2BB21603-CB52-4852-A3EA-A0E33B3EE286")> Public Enum enuTrackType
    enuTrackTypeVote = 0
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum

<Guid("F0380423-C0B3-49F5-96DE-DB254B4DE9FA")> Public Enum enuTradeTypes
    enuShorts = 1
    enuLongs
    enuBoth
End Enum

<Guid("B41E0BF6-5DD5-4E48-BB1F-ABDC200C26AA")> Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH
    enuPreMarket
    enuPostMarket
End Enum

''' <summary>
''' Stored as Short, with values starting at 100, so enuLinePropStyle = 100 through enuInRange =
''' 111.
''' </summary>
<Guid("736CC4BA-9A10-4A6F-8893-C3D973D35EDA")> Public Enum enuTrendlineProp As Short
    enuLinePropStyle = 100
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
    enuInRange
End Enum

<Guid("A1B7DC93-119C-4A94-9A6F-DE65D6B1C986")> Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn
End Enum

''' <summary>
''' enuCompileInvalid = 0 is the only non-compile value; the rest count up from enuCompileAll = 1 to
''' enuCompileQuickIndicators = 23.
''' </summary>
<Guid("5FB396CF-1435-4758-AE88-F9F68AAE7EBA")> Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    enuCompileGlobal
    enuCompileOuterloop
    enuCompileUserDefined
    enuCompileLists
    enuCompileStrategies
    enuCompileColorCharts
    enuCompileTradePlans
    enuCompileSetups
    enuCompileOptionTargets
    enuCompileTradeScopes
    enuCompileDynamicTrends
    enuCompileDSSSignalRanks
    enuCompileDSSMarketFilters
    enuCompileAlerts
    enuCompileQuickIndicators
End Enum

<Guid("50D91604-72D3-4978-AEDF-7F2D210D966F")> Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum

<Guid("732E847A-A80D-430D-9C10-9D83D60D88C9")> Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum

''' <summary>
''' The numeric order is not the order of the names: enuHighest1 (3) is above enuHighest2 (2).
''' </summary>
<Guid("66BA6D5E-C525-4A4D-9CAA-325023D1F8FE")> Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium = 1
    enuHighest2 = 2
    enuHighest1 = 3
End Enum

<Guid("EE05636F-BAC6-488A-8DFD-1C784EC2695D")> Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun = 2
End Enum

<Guid("E9D4751C-73B5-4CF0-AFC1-CA6950497912")> Public Enum enumShutdownMethod
    enuFileExit = 0
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum

''' <summary>
''' enuStartEnum and enuEndEnum alias the first and last real kinds (1 and 21), so a loop from
''' enuStartEnum To enuEndEnum visits enuIndicator through enuQuickIndicator exactly once. enuAny =
''' 22 lies just past that range. Adding a kind means moving enuEndEnum and enuAny with it.
''' </summary>
<Guid("905BD154-9268-4A96-BAC4-8B86C16E28AF")> Public Enum enumVBAScriptType
    enuInvalid = 0
    enuIndicator = 1
    enuStartEnum = 1
    enuSystem = 2
    enuStop = 3
    enuFloatFunc = 4
    enuBoolFunc = 5
    enuTechFormula = 6
    enuColorChartsFunc = 7
    enuNamedFormulas = 8
    enuOmniPilot = 9
    enuFilter = 10
    enuTradePlans = 11
    enuMeasurement = 12
    enuSetupFunc = 13
    enuOptionTarget = 14
    enuTradeScopeFloat = 15
    enuTradeScopeBool = 16
    enuDynamicTrendFunc = 17
    enuDSSSignalRankFunc = 18
    enuDSSMarketFilterFunc = 19
    enuAlertFunc = 20
    enuQuickIndicator = 21
    enuEndEnum = 21
    enuAny = 22
End Enum

#End Region
