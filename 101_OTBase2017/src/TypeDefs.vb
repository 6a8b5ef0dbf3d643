' Declares the shared enumerations and a few plain structures that the program passes around for
' profiles, signals, stops, realtime status, chart text drawing and symbol data; it holds no logic
' of its own. Only the non-Silverlight build brings in the System imports, while InteropServices
' is imported in both because every Guid and MarshalAs attribute below needs it. Each Guid
' attribute pins a fixed COM identifier on its type, and the MarshalAs attributes fix how
' structure fields are laid out when passed to unmanaged code. Many enums are bit flags combined
' with Or and tested with And. Others are plain ordinals whose declared order sets each value, so
' reordering or inserting members changes the numbers every caller sees.
#If SILVERLIGHT = 0 Then
Imports System
Imports System.ComponentModel.TypeConverter
#Else
#End If
Imports System.Runtime.InteropServices

''' : Indicates the type of investment being done
<Guid("05D962E0-2AFA-40E6-A452-DBC04EE9B523")>
Public Enum enuProfileType
    ''' <summary>
    ''' Implicit numbering gives Stocks 0, Futures 1 and Funds 2; enuInvalid is set explicitly to -1
    ''' so it stays outside that range.
    ''' </summary>
    enuStocks = 0
    enuFutures
    enuFunds
    enuInvalid = -1
End Enum

<Guid("6FABBBC9-33C6-40E4-BC28-7ADDF6DEED06")>
Public Enum enuProfileMode
    ''' <summary>
    ''' Implicit numbering gives EOD 0, RT 1 and Test 2, with enuInvalid fixed at -1.
    ''' </summary>
    enuEOD = 0
    enuRT
    enuTest
    enuInvalid = -1
End Enum

<Guid("7B498784-2980-4142-9BAC-2CFBB2A1818B")>
Public Enum enuProcessRequire
    ''' <summary>
    ''' Each requirement is a single bit, so requirements combine with Or; for example
    ''' NotInDataEvent Or SameMode gives 9, and (9 And SameProfile) yields 0.
    ''' </summary>
    [None] = 0
    NotInDataEvent = 1
    NotInAnalysisEvent = 2
    SameProfile = 4
    SameMode = 8
    ''' <summary>
    ''' ALL is &amp;HF = 1+2+4+8, so it covers only the four requirements above it;
    ''' AllowDuringExiting (&amp;H10) through AlwaysRunThroughTheQueue (&amp;H100) are not part of
    ''' it and must be Or-ed in separately.
    ''' </summary>
    ALL = &HF
    AllowDuringExiting = &H10
    AllowOnlyOnce = &H20
    EmptyCallstack = &H40
    NoUserInteraction = &H80
    AlwaysRunThroughTheQueue = &H100
End Enum

<Guid("EBB91AB1-BCB8-4BFE-AA69-4006A3C7F46A")>
Public Enum enuScanList
    ''' <summary>
    ''' Values run 0 to 4 in declared order, so an unset value reads as enuScanListAll.
    ''' </summary>
    enuScanListAll = 0
    enuScanListCurrent
    enuScanListMySymbols
    enuScanListSpecific
    enuScanListFocusList
End Enum


#Region " Enumeration: enuAScanRangeDirections "
#End Region

#Region " Enumeration: enuBaseCalcSimulationKeys "
#End Region

#Region "  Base Calc Types Used in Prefs OTC files "
#End Region

#Region "Old Back Test Types used in VBA -> VBB "
#End Region

#Region " Enumeration: enuColorAttributes "
#End Region


#Region " Initial Capital types"
<Guid("0F80AAEC-31BF-43DB-AB9E-340074ECA4D5")>
Public Enum enuPositionUnit
    ''' <summary>
    ''' Dollars is 0, so a default value of this type means dollars.
    ''' </summary>
    enuDollars = 0
    enuShares
End Enum
#End Region

#Region " Commandline option enum "
#End Region


#Region " OmniTrader Version release types "
<Guid("311D8E24-A802-4DFB-B0AA-85EA738F14F2")>
Public Enum enuReleaseType
    ''' <summary>
    ''' Values run 0 (ALPHARELEASE) to 4 (OFFICIALRELEASE) by position, so a greater value always
    ''' means a later entry in this list.
    ''' </summary>
    ALPHARELEASE
    BETARELEASE
    AUTOBUILD
    PRERELEASE
    OFFICIALRELEASE
End Enum
#End Region


#Region " Report Types "
<Guid("4E2B1F08-FCC5-4F09-B0A4-128968B92D49")> Public Enum enuReportTypes
    ''' <summary>
    ''' Report ids are positional, 0 for the first through 21 for enuPatternReport, so inserting a
    ''' member shifts every report after it.
    ''' </summary>
    enuStrategyPerformanceDetail
    enuSymbolPerformanceDetail
    enuStrategyPerformanceSummary
    enuSymbolPerformanceSummary
    enuStrategyPortfolioSimulation
    enuSymbolPortfolioSimulation
    enuVoteLineSummary
    enuVoteLineReport
    enuSystemsSummary
    enuSystemsPerformance
    enuGARuleSummary
    enuPortfolioAccountSummary
    enuPortfolioOrdersPending
    enuPortfolioOpenPositions
    enuPortfolioClosedPositions
    enuPortfolioTransactionHistory
    enuPortfolioScheduleD
    enuPortfolioEquity
    enuTradeReport
    enuTradesStatsReport
    enuConsensusReport
    enuPatternReport
End Enum
#End Region

#Region " Vote/System/Filter Enumeration "
''' : Enum indicating the type of vote being stored on the DB
<Guid("81D56E8E-7A65-475E-B7C5-7097C6EB31D6")>
Public Enum enuTrackType
    ' votes have to be the base vote number for old votelines
    enuTrackTypeVote = 0
    ''' <summary>
    ''' Counting on from the vote's 0 gives System 1 and Filter 2.
    ''' </summary>
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum
#End Region

#Region " Vote Type enumeration "
#End Region

#Region " Strategy Optimization Types "
<Guid("845EC3A9-B2F5-4BC4-9134-895A7B442A2E")>
Public Enum enuStrategyOptimizationType
    ''' <summary>
    ''' enuAny is 0, so an unset field of this type reads as enuAny.
    ''' </summary>
    enuAny
    enuNonOptimized
    enuOptimized
End Enum

#End Region

#Region " System Class "
<Guid("8217F9C4-3755-40D8-9656-705F02691887")>
Public Enum enuSystemClass
    ''' <summary>
    ''' Implicit values run 0 (Oscillator) to 4 (Divergence).
    ''' </summary>
    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum
#End Region

#Region " Terms "
''' : Each System need to be belong to a term
<Guid("77BD8D02-3351-41D8-BBC8-1448527D953B")>
Public Enum enuTerm
    ''' <summary>
    ''' enuTermNone at -1 keeps Short 0, Medium 1 and Long 2 usable as zero-based indexes.
    ''' </summary>
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
End Enum
#End Region

#Region " Terms and Labels "
''' : Connection status codes
<Guid("82D28E5F-FBCC-459C-A9F3-13294FCB3337")>
Public Enum enuRTStatusCode
    ''' <summary>
    ''' Only enuRTFailure is negative; outcomes such as enuRTLogonFailed (4) and enuRTTimeout (10)
    ''' are positive, so the sign alone does not separate success from failure.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized = 0
    enuRTSuccess = 1
    ''' <summary>
    ''' Numbering continues from Success 1, giving ServerClosed 2 through Reconnecting 14.
    ''' </summary>
    enuRTServerClosed
    enuRTLogoff
    enuRTLogonFailed
    enuRTLogonOK
    enuRTMaxConnectionsReached
    enuRTUserNotFound
    enuRTPasswordNotFound
    enuRTSymbolNotFound
    enuRTTimeout
    enuRTConnectFailed
    enuRTInitializePending
    enuRTDisconnected
    enuRTReconnecting
End Enum
#End Region

#Region " Realtime Startup "
<Guid("31237575-83A4-4AA9-918D-B1CBC4052341")>
Public Enum enuRTStartup
    enuAlways = 0
    enuRTProfile = 1
    enuManual = 2
End Enum
#End Region


#Region " Trading Sessions Enumerator "
''' : Trading sessions
<Guid("62E10327-7A8B-4827-B77A-8DFE1CA782B7")>
Public Enum enuTradingSession
    ''' <summary>
    ''' Invalid is 0, so a default-initialised session reads as invalid rather than regular hours.
    ''' </summary>
    enuInvalid = 0
    enuRTH              'Regular trader hours
    enuPreMarket
    enuPostMarket
End Enum
#End Region

''' : Available sources of information in the OT3 system for the blue book
<Guid("58BC674E-95A6-4C7D-90B8-D8DF1A112D31")>
Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList = 1
    enuSymbol = 2
End Enum

''' : Indicates what items we want set or updated inside the active chart
<Guid("1EFA7852-093A-464F-BAF4-A43E1F6F4675")>
Public Enum enuSymbolCommand
    ''' <summary>
    ''' Each member is a distinct power of two from 1 to 32768, so commands combine with Or;
    ''' enuSymbolAnalyze Or enuSymbolRunStrategies gives 96. No member is 0, so an empty request has
    ''' no name.
    ''' </summary>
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

#Region " Enumeration enuParameterUses "
#End Region

#Region " Enumeration Main Signals "

''' : This enumeration declare the possible values for signals in the OT2+ system
<Guid("D24DEC4D-C2BF-4B3D-81B4-D9DA9387C56F")>
Public Enum enuSignals
    'Main Signals
    enuSignalsNone = 0
    ''' <summary>
    ''' Each signal is a single bit, declared out of numeric order (Pending 2048 to 8192 sit below
    ''' Trading 16384 and 32768), so test with And; enuSignalsLong Or enuSignalsPendingExit gives
    ''' 2049.
    ''' </summary>
    enuSignalsLong = 1
    enuSignalsShort = 2
    enuSignalsExit = 4
    enuSignalsReinforcingLong = 512
    enuSignalsReinforcingShort = 1024
    'Secondary Signals
    enuSignalsTradingLong = 16384
    enuSignalsTradingShort = 32768
    enuSignalsPendingLong = 4096
    enuSignalsPendingShort = 8192
    enuSignalsPendingExit = 2048
    ' Partials
    enuSignalsPartialBuy = 268435456
    enuSignalsPartialSell = 536870912
End Enum

<Guid("637C7994-57CE-41C0-BFBE-42C3F6A84055")>
Public Enum enuTradeTypes
    ''' <summary>
    ''' enuBoth is 3, equal to enuShorts Or enuLongs, so (value And enuLongs) &lt;&gt; 0 holds for
    ''' both enuLongs and enuBoth.
    ''' </summary>
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum
''' : This enumeration indicate the types of enter signals.
''' : Replace enuSignalDirection from 0.99
<Guid("23390F78-E270-48F3-981C-E46A3FBEA048")>
Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Both is 0 here, unlike enuTradeTypes where both directions is 3, so values of the two enums
    ''' cannot be exchanged.
    ''' </summary>
    Both = 0
    SigLong = 1
    SigShort = 2
End Enum

#End Region

#Region " Enumeration astEnterSrcs "
#End Region

#Region " Enumeration Stops "
''' : Not quite used, was the list of stops and numeric values but its kind of diferent in every scenario. not quite different
<Guid("5F9DD0DD-AC1B-489C-BB77-5F9CD8E1D016")>
Public Enum enuStops
    'System Generated Stops
    enuStopReversing = 16
    enuStopSystemDefined = 32
    'Inactivity and Fixed Stops
    enuStopFixedLoss = 48
    enuStopLossPivot = 64
    enuStopInactivity = 80
    enuStopFixedProfit = 96 ' Fixed Stop
    enuStopProfitPivot = 112
    enuStopProfitTrail = 128
    enuStopBreakEven = 144
    'Indicator Stops
    enuStopTrailPivot = 224
    enuStopNextPivot = 240 ' Pattern Stop
    enuStopMovAvgXOver = 256
    enuStop2MovAvgXOver = 272
    enuStopEights = 304 'Reversing volatility stop
    'User Stop
    enuStopUserDefined = 320
    enuStopNBar = 336 ' Stop Tiempo
    enuStopTimeBoundary = 352 ' Stop Tiempo Boundary
    enuStopOptionExpiration = 368
    enuStopPositionFixedLoss = 384
    enuStopPositionFixedProfit = 400
    enuStopPositionTrailing = 416
    enuStopTRADEPLAN = 432
    enuStopGENERATED = 448
    enuStopEndOfData = 496
End Enum
#End Region




#Region "Chart  Color Attributes "


#End Region

#Region "Chart Display Modes"

#End Region

#Region " Mark Type Used for the OHLCdrawing "
#End Region

#Region " Operation Types "
#End Region

#Region " Trading Units Enumerator "
<Guid("3FC335AC-98FE-4E2E-B04B-9770E2045410")>
Public Enum enuUnitType
    ''' <summary>
    ''' Price is 1 and Return is 2; no member is 0.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn
End Enum

#End Region

#Region " Enumerations for Error Reporting "
#End Region


#Region " Enumerations for Periodicity "
<Guid("D59D112A-2175-4E52-9AF3-DCC4CD6B92DF")>
Public Enum enuSeasonalityFloatingPeriod
    ''' <summary>
    ''' Implicit values run Yearly 0 to Daily 4.
    ''' </summary>
    enuYearly
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum
<Guid("A54E0FF1-0BEC-4783-A707-6B9250F9D241")>
Public Enum enuSeasonalityPeriodicity
    ''' <summary>
    ''' Implicit values run Quarterly 0 to HourOfDay 7.
    ''' </summary>
    enuSeasonalityQuarterly
    enuSeasonalityMonthly
    enuSeasonalityWeekOfYear
    enuSeasonalityWeekOfQuarter
    enuSeasonalityDayOfMonth
    enuSeasonalityDayOfWeek
    enuSeasonalityHourOfWeek
    enuSeasonalityHourOfDay
End Enum
#End Region


#Region " Enumeration: enuPriceScalePosition "
<Guid("2F584678-C04B-42B8-861E-6B186EAEEBB4")>
Public Enum enuPriceScalePosition
    ''' <summary>
    ''' Right is 0, so an unset position means the right side.
    ''' </summary>
    enuPriceScaleRight
    enuPriceScaleLeft
End Enum
#End Region

#Region " Enumeration: enuTextAlign "
<Guid("6613FFA2-DD88-4A65-9C6D-945E9F4D230D")>
Public Enum enuTextAlign
    ''' <summary>
    ''' The values match the Win32 TA_ text-alignment constants: Left, Top and NoUpdateCP all share
    ''' 0, and converting 0 back to a name cannot tell which of the three was meant; Right Or Bottom
    ''' gives 10.
    ''' </summary>
    enuTextAlignLeft = 0&
    enuTextAlignRight = 2&
    ''' <summary>
    ''' Center (6) contains Right's bit 2, and BaseLine (24) contains Bottom's bit 8, so check these
    ''' by comparing the masked value, e.g. (v And 6) = enuTextAlignCenter, not by one And.
    ''' </summary>
    enuTextAlignCenter = 6&
    enuTextAlignTop = 0&
    enuTextAlignBottom = 8&
    enuTextAlignBaseLine = 24&
    enuTextAlignNoUpdateCP = 0&
    enuTextAlignUpdateCP = 1&
End Enum
#End Region

#Region " Enumeration: enuTextFormat "
<Guid("49BD1780-0E1E-40D7-AC70-F4CC46F55195")>
Public Enum enuTextFormat
    ''' <summary>
    ''' The values match the Win32 DrawText DT_ flags. LeftTop, Left and Top are all 0 and cannot be
    ''' detected with And. Center 5 is HCenter 1 plus VCenter 4, and RightBottom 10 is Right 2 plus
    ''' Bottom 8.
    ''' </summary>
    enuTextFormatLeftTop = 0
    enuTextFormatLeftBottom = 8
    enuTextFormatLeft = 0
    enuTextFormatTop = 0
    enuTextFormatRightTop = 2
    enuTextFormatRightBottom = 10
    enuTextFormatRight = 2
    enuTextFormatBottom = 8
    enuTextFormatHCenter = 1
    enuTextFormatVCenter = 4
    enuTextFormatCenter = 5
    ''' <summary>
    ''' From here each member is a single bit from 16 upward; the ellipsis flags at 16384, 32768 and
    ''' 262144 skip the bits between.
    ''' </summary>
    enuTextFormatWordBreak = 16
    enuTextFormatSingleLine = 32
    enuTextFormatExpandTabs = 64
    enuTextFormatTabStop = 128
    enuTextFormatNoClip = 256
    enuTextFormatExternalLeading = 512
    enuTextFormatCalcRect = 1024
    enuTextFormatNoPrefix = 2048
    enuTextFormatPathEllipsis = 16384
    enuTextFormatEndEllipsis = 32768
    enuTextFormatWordEllipsis = 262144
End Enum
#End Region

#Region " Enumeration: enuZOrder "
<Guid("BC661997-C881-45CF-874A-A4F1E39E0949")>
Public Enum enuZOrder
    ''' <summary>
    ''' Values rise from Back 0 to FrontFront 3.
    ''' </summary>
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum
#End Region


#Region " Enumerations used for Fibonacci Trend Lines "
<Guid("B50BDC2F-D35A-42F2-B90E-9FA955A17E41")>
Public Enum enuTrendlineProp As Short
    ''' <summary>
    ''' Stored as Short and starting at 100, so property ids run from Style 100 to InRange 111 in
    ''' declared order.
    ''' </summary>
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
#End Region


#Region " Enumeration: enuPriceUnit "
<Guid("38E670FC-E7E7-4E3B-987C-1A77C5A2C338")>
Public Enum enuPriceUnit
    ''' <summary>
    ''' Explicit values 0 to 4 keep each unit fixed regardless of order.
    ''' </summary>
    enuPriceUnitNone = 0
    enuPriceUnitATR = 1
    enuPriceUnitPercent = 2
    enuPriceUnitPoints = 3
    enuPriceUnitPip = 4
End Enum
#End Region

#Region " Enumerations to describe list of RT Fields returning from the RT Manager "
'''     : List of Fields layed out into a type structure to use them together and in an encoded way
<Guid("A7D83855-A047-455A-AD8D-A0870856A4FB")>
Public Structure t_RTFieldChange
    ''' <summary>
    ''' Dim inside a Structure declares a Public field; a new value holds 0 here, False in
    ''' bCorrection and Nothing in both arrays until they are assigned.
    ''' </summary>
    Dim nNumFields As Short
    Dim anFields() As enuField
    ''' <summary>
    ''' Marshaled as a SAFEARRAY of VARIANT, so each element must be convertible to a VARIANT when
    ''' the structure crosses into unmanaged code.
    ''' </summary>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Dim aoValues() As Object
    ''' <summary>
    ''' Marshaled as a 16-bit VARIANT_BOOL, where True crosses as -1 and False as 0.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bCorrection As Boolean
End Structure
#End Region


#Region " Data Abstraction Layer: enuProcessRequire "
#End Region


#Region " Enumeration to Agroup fields used in the portsim compare dialog "
<Guid("E9759A92-7879-4C0B-89F0-EEBD7BB08111")>
Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuNone and enuStart are both 0, so iterating From enuStart To enuEnd visits 17 values (0 to
    ''' 16), the first being the None slot.
    ''' </summary>
    enuNone = 0
    enuStart = 0
    enuLongShort
    enuSymbol
    enuExchange
    enuAdvisor
    enuBTHR
    enuBTAPR
    enuBTNumLongs
    enuBTNumShorts
    enuBTNumTrades
    enuBTNumProfitableLongs
    enuBTNumProfitableShorts
    enuBTNumProfitableTrades
    enuBTNetProfit
    enuBTAvgProfitPerTrade
    enuBTNumDaysInTrade
    enuStrategy
    ''' <summary>
    ''' enuEnd aliases enuStrategy (16), so a member appended after enuStrategy falls outside
    ''' enuStart To enuEnd unless enuEnd is pointed at it.
    ''' </summary>
    enuEnd = enuStrategy
End Enum
#End Region

<Guid("74F349DD-90EF-4C4E-B870-0E13D359AF79")>
Public Enum enuTargetMode
    ''' <summary>
    ''' None is 0, followed by Long 1, Short 2 and Auto 3.
    ''' </summary>
    enuNone = 0
    enuLong
    enuShort
    enuAuto
End Enum

#Region " Enumerations for Pattern Targets "
<Guid("50CCB47E-CE50-4EB3-83AB-FBE331E84599")>
Public Enum enuTargetMethod
    ''' <summary>
    ''' Implicit values run Fibonacci 0 to Custom 3.
    ''' </summary>
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum
#End Region


#Region " VBA Compile Project "
<Guid("DBF1D7FA-C31C-4DC2-9198-559C900501BA")>
Public Enum enuVBACompileProject
#Region " Invalid "
    ''' <summary>
    ''' The #Region lines inside the enum only group members in the editor; numbering runs straight
    ''' through them, giving enuCompileAll 1, enuCompileAllSetups 8, enuCompileGlobal 9 and
    ''' enuCompileQuickIndicators 23.
    ''' </summary>
    enuCompileInvalid = 0
#End Region
#Region " Alls "
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
#End Region
#Region " Individual "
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
#End Region
End Enum
#End Region

#Region " VB Script Types "
''' : Indicates the type of script, is this an Indicator? System? A futures Terms calculation?
<Guid("DE4B6CAD-B390-4FF6-A8EA-2D5355A5A045")>
Public Enum enumVBAScriptType
    ''' <summary>
    ''' enuIndicator and enuStartEnum are both 1, and counting on from there puts enuQuickIndicator
    ''' at 21, the same value as enuEndEnum; so enuStartEnum To enuEndEnum spans every script kind,
    ''' with enuAny (22) just outside.
    ''' </summary>
    enuInvalid = 0
    'Indicator
    enuIndicator = 1
    enuStartEnum = 1
    enuSystem
    enuStop
    enuFloatFunc
    enuBoolFunc
    enuTechFormula
    enuColorChartsFunc
    enuNamedFormulas
    enuOmniPilot
    enuFilter
    enuTradePlans
    enuMeasurement
    enuSetupFunc
    enuOptionTarget
    enuTradeScopeFloat
    enuTradeScopeBool
    enuDynamicTrendFunc
    enuDSSSignalRankFunc    ' Stores the generic call to the DSS 
    enuDSSMarketFilterFunc
    enuAlertFunc
    enuQuickIndicator
    ''' <summary>
    ''' A kind inserted before this line would take 22 and collide with enuAny unless both explicit
    ''' values are raised.
    ''' </summary>
    enuEndEnum = 21
    enuAny = 22
End Enum
#End Region

#Region " Available Plot Types "
<Guid("13432649-1A9A-4A7E-995E-BB4C608DBF97")>
Public Enum enuPlotType
    enuPlotTypeNone = 0
    enuPlotTypeSystem = 1
    enuPlotTypeIndicator = 2
    enuPlotTypeFilter = 3
    enuPlotTypeStops = 4
    enuPlotTypePatterns = 5
    enuPlotTypeTradePlans = 6
    enuPlotTypeMeasurement = 7
    ''' <summary>
    ''' enuNumPlotTypes (8) equals the count of plot types 0 to 7, so an array dimensioned 0 To
    ''' enuNumPlotTypes - 1 has one slot per type, enuPlotTypeNone included.
    ''' </summary>
    enuNumPlotTypes = 8
End Enum
#End Region

#Region " Available Plot Scales "
<Guid("51455C17-95D7-480A-AB92-1B67598FDF1A")>
Public Enum enuPlotScale
    ''' <summary>
    ''' Custom is 0, so an unset scale means custom.
    ''' </summary>
    enuPlotScaleCustom = 0
    enuPlotScalePrice = 1
    enuPlotScaleVolume = 2
End Enum

#End Region

#Region " Time and Date Rule Info "
#End Region

#Region " Supported Services Bitflags "
<Guid("7160B491-B820-4FE0-9BDF-B8AEC534D538")> Public Enum enuService
    ''' <summary>
    ''' Services are single bits; enuServiceAll = &amp;HFFFF sets all sixteen low bits, so it passes
    ''' an And test for every member here and for bits no member names.
    ''' </summary>
    enuServiceQuotes = 1
    enuServiceIntraday = 2
    enuServiceHistorical = 4
    enuServiceAll = &HFFFF
End Enum


#Region " DSS Combo Dll Defintions "
<Guid("42454B63-4E2B-4D68-9A68-5352A497715C")>
Public Enum enumNotifyPriority
    ''' <summary>
    ''' Values are Lowest 0, Medium 1, Highest2 2, Highest1 3, so numerically Highest1 ranks above
    ''' Highest2.
    ''' </summary>
    enuLowest = 0
    enuMedium
    enuHighest2
    enuHighest1
End Enum
<Guid("9705EDA1-C770-46B4-90EB-C74C28114BF2")>
Public Enum enumRunType
    ''' <summary>
    ''' Partial is 1 and Full is 2; no member is 0.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun
End Enum
#End Region

''' : Indicates the method used to consider the system signals in order to issue a system signal.
<Guid("316FAA14-66B5-42A6-AC66-63FFBAB24221")>
Public Enum enuSystemSignalsMethod
    ''' <summary>
    ''' Implicit values run OFF 0 to PERCENT 3.
    ''' </summary>
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum
#End Region

#Region " Shutdown Method "
<Guid("D7418310-1B04-4E9B-B162-9C5B2871FF1B")>
Public Enum enumShutdownMethod
    ''' <summary>
    ''' Implicit values run FileExit 0 to WMCLOSE 5.
    ''' </summary>
    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum
#End Region

<Guid("5DC1FE83-362E-4676-9B91-671B94677909")>
Public Enum enuPlaceOrderResult
    ''' <summary>
    ''' Only 0 is success; non-zero values include the pending states 8 to 10, so a non-zero result
    ''' does not by itself mean the order failed.
    ''' </summary>
    enuPlaceOrderResultSuccess = 0
    enuPlaceOrderResultUnknownError = 1
    enuPlaceOrderResultUnknownSymbol = 2
    enuPlaceOrderResultNotEnoughMoney = 3
    enuPlaceOrderResultInvalidOrder = 4
    enuPlaceOrderResultCantShort = 5
    enuPlaceOrderResultNotUpTick = 6
    enuPlaceOrderResultRejected = 7
    enuPlaceOrderResultPendingSubmit = 8
    enuPlaceOrderResultPendingCancel = 9
    enuPlaceOrderResultPreSubmitted = 10
End Enum

<Guid("3F95E859-84E8-40A4-8CD9-FEB38EC6B52A")>
Public Enum enuSortType
    ''' <summary>
    ''' Values 0 to 2 select Single, Integer or String handling.
    ''' </summary>
    enuDataSingle = 0
    enuDataInteger = 1
    enuDataString = 2
End Enum

<Guid("F0C8DD34-60AA-4903-B17E-F16DECD1D6C4")>
Public Enum enuSymbolType
    ''' <summary>
    ''' No member is 0, so an unset tSymbol.nSymbolType matches no name and differs from
    ''' enuSymbolTypeInvalid (-1).
    ''' </summary>
    enuSymbolTypeInvalid = -1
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
    enuSymbolTypeOptionableEquity = 13
    enuSymbolTypeOptionableEquityV2 = 14
End Enum

#Region " Enumeration Strategy Exit Types "
<Guid("3C001A87-1AFB-441C-A566-142AA3DDB73F")>
Public Enum enuStrategyExitType
    ''' <summary>
    ''' enuAny is 0, so an unset exit type reads as any.
    ''' </summary>
    enuAny
    enuMechanical
    enuNextPivotPoint
End Enum
#End Region

' Set up only valid for equities for now
<Guid("4F6BEDD4-5EF1-4067-A690-1B61A95B34BF")>
Public Enum enuSymbolClass
    ''' <summary>
    ''' Invalid is 0 and the rest are single bits, so classes combine, e.g. enuETF Or enuOptionable
    ''' gives 12.
    ''' </summary>
    enuInvalid = 0
    enuDefault = 1
    enuGroup = 2
    enuETF = 4
    enuOptionable = 8
End Enum

#Region "Test Period Type Enumeration "
<Guid("7D2F44AB-ACF6-408C-991A-DBB12A14C6BB")>
Public Enum enuTestPeriodType
    ''' <summary>
    ''' Floating is 0 and Fixed is 1.
    ''' </summary>
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum
#End Region

#Region "Simulation Periods type "
<Guid("4AE0735C-DD71-422E-9BDB-3FE25D16CB08")>
Public Enum enuSimulationPeriod
    ' Indicates the period of which the portfolio must be simulated. BackTest or ForwardTest Period
    enuBackTest
    ''' <summary>
    ''' enuBoth is its own value 2, not BackTest Or ForwardTest (which would be 1); DateRange is 3.
    ''' </summary>
    enuForwardTest
    enuBoth
    enuDateRange
End Enum
#End Region

' Class to handle the ratio methods for Symbol pairs
Public Enum enuSymPairRatioMethod
    ''' <summary>
    ''' Implicit values run PriceRatio 0 to SDRRatio 4.
    ''' </summary>
    PriceRatio
    BetaRatio
    Division
    ATRRatio
    SDRRatio
End Enum

' Class to indicate what operation to execute while calculating ratio between two symbols or groups
Public Enum enuSpreadOperation
    ''' <summary>
    ''' None is 0; the AB and BA pairs are separate values (2 and 3, 5 and 6), so operand order is
    ''' carried in the member itself.
    ''' </summary>
    None
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum


#Region "Alert Type enumeration (PriceField used as Tag on the TeechForgulaAtom in the TFScripts for events "
#End Region

''' : This enumeration declares the possible values of PriceField on main price types
<Guid("E2DF388D-B9B2-4325-A99C-9ED93D91A088")>
Public Enum enuPrice
    ''' <summary>
    ''' Invalid is -1 and Open starts at 1, so no member is 0; Close is 4, Volume 5 and OpenInterest
    ''' 6.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
End Enum


<Guid("4B897D06-5BD0-4DB9-84E9-89B545B45F8D")>
Public Enum enuRTStatistic
    ''' <summary>
    ''' Values start at 1, giving Last 4, Volume 8, TradeTime 15 and AskTime 22.
    ''' </summary>
    enuRTOpen = 1
    enuRTHigh
    enuRTLow
    enuRTLast
    enuRTPrevClose
    enuRTBid
    enuRTAsk
    enuRTVolume
    enuRTOpenInt
    enuRTTradeSize
    enuRTBidSize
    enuRTAskSize
    enuRTBidExchange
    enuRTAskExchange
    enuRTTradeTime
    enuRT52WeekHigh
    enuRT52WeekLow
    enuRTNet
    enuRTNetPct
    enuRTBidIndicator
    enuRTBidTime
    enuRTAskTime
End Enum


#Region " Columns and Allowed Periodicity "
#End Region

#Region " Trend Lines enumerations "

#End Region


#Region " Bitmap Directions "

#End Region  ' Bitmap Directions

#Region " Paling "

<Guid("CBD45014-1B3B-4A6B-875E-FBA774D9E039")>
Public Enum enuSystemPalette
    ''' <summary>
    ''' Implicit values run Green 0 to Blue 6.
    ''' </summary>
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum
#End Region


#Region " Sector Placement Type "
<Guid("E2E87D27-12FF-4BBA-B60E-D587C10FCEE2")>
Public Enum enuSectorPlacement
    ''' <summary>
    ''' Implicit values run Auto 0 to MaxCols 2.
    ''' </summary>
    enuAuto
    enuMaxRows
    enuMaxCols
End Enum
#End Region


#Region " Pattern Find Type "
#End Region
''' : Represents the systems which won't take entry signals.
<Guid("A6986451-A1C0-4990-A79E-E9F726207F8B")>
Public Enum enuSystemPlotType
    ''' <summary>
    ''' None is -1, then Full 0, Annotation 1 and Both 2; Both is its own ordinal, not Full Or
    ''' Annotation.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum

#Region "Option specific enumeration"
#End Region

#Region " Historical Data Providers Volume Reliability Level "
#End Region

#Region " Enumeration: enuPriority "
<Guid("C68B601F-4EC2-475C-910F-15912048EE32")>
Public Enum enuPriority
    ''' <summary>
    ''' High is 0 and Low 2, so sorting ascending by value puts High first; System comes last at 3.
    ''' </summary>
    enuPriorityHigh
    enuPriorityNormal
    enuPriorityLow
    enuPrioritySystem
End Enum
#End Region

<Guid("8DEEA40C-BA50-40C3-81DA-883F1C0C455D")>
Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' Values run Chart 0 to Bulk 9 in declared order.
    ''' </summary>
    enuPriorityChart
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
#Region " Real World Interface "
#End Region

#Region " Vote Enumeration "
<Guid("A3C6A378-DB87-44D5-859C-017A34D7744D")>
Public Enum enuVotingStrategy
    ''' <summary>
    ''' ClassicOT is 0, so it is the default; the ARM2 variants take 2 to 4.
    ''' </summary>
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum

#End Region


#Region " Recalc Options "
<Guid("908DD64B-4BD1-4D0B-B73A-94A0B15D73AF")>
Public Enum enuRecalcChart
    ''' <summary>
    ''' All is 3, equal to SystemPlot Or Refresh.
    ''' </summary>
    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh = 2
    enuRecalcChartAll = 3
End Enum
#End Region

#Region " Context menu analysis enumeration "
#End Region

#Region " Historical Data Class "
''' : Enumeration to describe the assets classes where symbols could belong to
''' : Used by the base calculation classes to declare the navigation class by assets
''' : This indicate the packet class that will be used in the bag in order to get the
''' : RPC DataClass from the string
#End Region

<Guid("61ECE1F2-3D50-4193-AB77-9957CA270C09")>
Public Structure tScale
    ''' <summary>
    ''' All four fields are Single and start at 0 in a new value.
    ''' </summary>
    Dim fOriginX As Single
    Dim fOriginY As Single
    Dim fWidth As Single
    Dim fHeight As Single
End Structure

<Guid("6BFACAF5-112F-4E77-B62E-3B0377520BF5")>
Public Structure tSymbol
    ''' <summary>
    ''' Each string field is marshaled as a COM BSTR when passed to unmanaged code.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sDisplaySymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    ''' <summary>
    ''' A new value holds 0 here, which matches no enuSymbolType member.
    ''' </summary>
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSector As String
    <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
End Structure

<Guid("3FAD6963-A7F5-409D-BB6C-BC5CC5581008")>
Public Structure tTrendLine
    Dim fSlope As Single
    Dim fIntercept As Single
    ''' <summary>
    ''' The five Integer fields all start at 0 in a new value.
    ''' </summary>
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer
End Structure
