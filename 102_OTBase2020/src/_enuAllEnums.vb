' Declares enumerations that are shared across COM interop. Each one carries a fixed Guid so
' type-library clients keep resolving it. Each member's number is the value actually exchanged, so
' renumbering a member changes what existing callers send and receive. Where zero is a member, it
' is the value an unassigned variable of that enum holds.
Imports System.Runtime.InteropServices















































''' <summary>
''' Members are bit flags combined with Or: Center is 5, which is HCenter 1 plus VCenter 4, and
''' RightBottom is 10, which is Right 2 plus Bottom 8. Left and Top are zero and add no bits, so
''' left or top alignment is just the absence of the right, bottom and centering bits. Masking a
''' value with And against Left or Top always gives zero.
''' </summary>
<Guid("5C74ED22-877C-4DC1-ACF5-E6201FF809CF")> _
Public Enum enuTextFormat
    enuTextFormatLeftTop = 0
    enuTextFormatLeftBottom = 8
    enuTextFormatLeft = 0 'intentional duplicate
    enuTextFormatTop = 0 'intentional duplicate
    enuTextFormatRightTop = 2
    enuTextFormatRightBottom = 10
    enuTextFormatRight = 2 'intentional duplicate
    enuTextFormatBottom = 8 'intentional duplicate
    enuTextFormatHCenter = 1
    enuTextFormatVCenter = 4
    enuTextFormatCenter = 5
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

<Guid("80DE0DA2-CD16-4F07-9413-B3D8865AD1BD")> _
Public Enum enuTimeframeMethod
    enuDynamic = 1
    enuPrevBar = 2
End Enum

<Guid("062DDD85-90F9-43B3-B3F4-2225C7E8BB14")> _
Public Enum enuTrackType
    enuTrackTypeVote = 0
    enuTrackTypeSystem = 1
    enuTrackTypeFilter = 2
End Enum

''' <summary>
''' enuBoth is 3, which is enuShorts 1 plus enuLongs 2, so it has both bits set when tested with
''' And.
''' </summary>
<Guid("A7D1E962-39B8-41F8-B6B2-ED0213351CA9")> _
Public Enum enuTradeTypes
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum

<Guid("1A3D6993-D626-429B-9026-3504B99EB4D8")> _
Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum

''' <summary>
''' Only the first member is numbered explicitly, and each later member is one above the one before
''' it. So enuLinePropWidth is 101 and enuInRange is 111, and inserting a member mid-list renumbers
''' every member below it.
''' </summary>
<Guid("04BB6D1F-32A3-4F8E-9B95-CFF35AB6C619")> _
Public Enum enuTrendlineProp As Short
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

<Guid("D8DA882A-B38D-43A4-9967-A3642E4C1664")> _
Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum

''' <summary>
''' Values 1 to 9 request groups of objects and values 10 to 28 request single categories, while an
''' unset request reads as enuCompileInvalid.
''' </summary>
<Guid("00DE95E2-610B-45CB-AAA4-ED5200A3F515")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined = 2 'compiles all user-defined objects.  There are separate breakdowns of each of these entries
    enuCompileAllUserDefinedGlobal = 3 'compiles 1. global module and 2. Formula Globals script
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5 ' shortcut for filter, system, vote, throttle
    enuCompileAllColorCharts = 6
    enuCompileAllTradePlans = 7
    enuCompileAllSetups = 8
    enuCompileAllITS = 9
    enuCompileGlobal = 10
    enuCompileOuterloop = 11
    enuCompileUserDefined = 12
    enuCompileLists = 13
    enuCompileStrategies = 14
    enuCompileColorCharts = 15
    enuCompileTradePlans = 16
    enuCompileSetups = 17
    enuCompileOptionTargets = 18
    enuCompileTradeScopes = 19
    enuCompileDynamicTrends = 20
    enuCompileDSSSignalRanks = 21
    enuCompileDSSMarketFilters = 22
    enuCompileAlerts = 23
    enuCompileQuickIndicators = 24
    enuCompileITS = 25
    enuCompileWizard = 26
    enuCompileInternalIndicators = 27
    enuCompileThrottle = 28
End Enum

<Guid("DD2CF9DA-E575-48EA-BFF2-9E4A8D9A8C05")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly = 1
    enuVotingStrategyARM2R2 = 2
    enuVotingStrategyARM2R3 = 3
    enuVotingStrategyARM2R4 = 4
End Enum

<Guid("14C7942A-5992-4B40-931C-D1A039C2018A")> _
Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum

'===========================================================================================================================
' Following enums are obsolete, but retained for backwards compatability in HTML calls to Windows Script.

<Guid("47DC0A6B-6B6C-424B-B5D8-4DBEDC42244C")> _
Public Enum enumNotifyPriority ' OT4.0 Obsolete
    enuLowest = 0
    enuMedium = 1
    enuHighest2 = 2
    enuHighest1 = 3
End Enum

<Guid("B55053BD-1E42-4919-A0E4-11FC05CC92E6")> _
Public Enum enumRunType ' OT4.0 Obsolete
    enuPartialRun = 1
    enuFullRun = 2
End Enum

<Guid("8734ECDE-F013-4BE0-8DF4-6738DBFE46C0")> _
Public Enum enumShutdownMethod ' OT4.0 Obsolete
    enuFileExit = 0
    enuExitOT = 1
    enuUnload = 2
    enuEnd = 3
    enuExitProcess = 4
    enuWMCLOSE = 5
End Enum

<Guid("214CB5DE-0927-4151-94FE-CE2F8206EB11")> _
Public Enum enumVBAScriptType ' OT4.0 Obsolete in favor of enuScriptTypeID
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
    enuITSFilter = 22
    enuITSRank = 23
    enuITSMarketState = 24
    enuSWMarketState = 25
    enuInternalIndicator = 26
    enuNamedFormulaMarketState = 27
    enuNamedFormulaTradeFiltering = 28
    enuNamedFormulaTradeRanking = 29
    enuThrottle = 30
    enuEndEnum = 30
    enuAny = 31

End Enum
