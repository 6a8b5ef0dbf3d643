' Defines enumerations shared across the program, each carrying a fixed Guid attribute so its type
' identity stays stable when exported to COM. They cover trade direction, script categories,
' compile targets, notification and shutdown choices, text drawing and alignment flags, trendline
' properties and trading terms. Some enums are sequential codes where order matters; others are
' bit flags meant to be combined with Or.
Option Explicit On
Imports System.Runtime.InteropServices


<Guid("A3DE507F-99F2-4F58-8E83-B83C2C4B8BCB")> _
Public Enum enuTradeTypes
	enuShorts = 1
	enuLongs = 2
	''' <summary>
	''' Numerically enuBoth equals enuShorts Or enuLongs (1 Or 2 = 3), so the direction can be
	''' tested bit by bit.
	''' </summary>
	enuBoth = 3
End Enum

<Guid("A46571E4-D137-4DB5-957E-A33CFEE4CE03")> _
Public Enum enumVBAScriptType
	enuInvalid = 0
	enuIndicator = 1
	''' <summary>
	''' enuStartEnum and enuEndEnum alias the first and last real types, so a loop between them
	''' visits 1 through 16 and skips enuInvalid and enuAny. Adding a type after enuTradeScopeBool
	''' means moving enuEndEnum and renumbering enuAny.
	''' </summary>
	enuStartEnum = enuIndicator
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
	enuEndEnum = enuTradeScopeBool
	enuAny = 17
End Enum

<Guid("B334FEC8-9BA4-4FEE-88E2-B86B80727369")> _
Public Enum enuVBACompileProject
	enuCompileInvalid = 0
	''' <summary>
	''' Members without values count up by one from the previous member, so enuCompileAll is 1 and
	''' enuCompileTradeScopes is 18; inserting a member shifts every later value.
	''' </summary>
	enuCompileAll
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
End Enum

<Guid("96A72E84-7A33-43A6-BA6B-50ECEFE8F96C")> _
Public Enum enumNotifyPriority
	enuLowest = 0
	enuMedium = 1
	enuHighest2 = 2
	''' <summary>
	''' enuHighest1 has the larger value, 3, above enuHighest2 at 2.
	''' </summary>
	enuHighest1 = 3
End Enum

<Guid("0734BA3E-24A9-4D5A-95C0-2A6F929C36AE")> _
Public Enum enumShutdownMethod
	enuFileExit = 0
	enuExitOT = 1
	enuUnload = 2
	enuEnd = 3
	enuExitProcess = 4
	enuWMCLOSE = 5
End Enum

<Guid("E4B62A2C-D443-4CEA-84AF-CB0BCA254874")> _
Public Enum enumRunType
	enuPartialRun = 1
	enuFullRun = 2
End Enum

<Guid("86EB919C-BB42-4FCB-890D-4241490D2135")> _
Public Enum enuTextFormat
	''' <summary>
	''' The values match the Win32 DrawText format flags and combine with Or. Several names share
	''' values: Left, Top and LeftTop are all 0, and Center &amp;H5 is HCenter Or VCenter.
	''' </summary>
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
	enuTextFormatPathEllipsis = &H4000	' Both Win9x and NT
	enuTextFormatEndEllipsis = &H8000	' Win9x Win98 Win NT4
	enuTextFormatWordEllipsis = &H40000	' Win2k only
End Enum

<Guid("381D3717-9DE5-4975-B00E-674E3F36C9BB")> _
Public Enum enuTextAlign
	''' <summary>
	''' The values match the Win32 SetTextAlign flags. Center &amp;H6 contains the Right bit &amp;H2
	''' and BaseLine &amp;H18 contains Bottom &amp;H8, so a bit test for Right or Bottom also
	''' matches those.
	''' </summary>
	enuTextAlignLeft = &H0
	enuTextAlignRight = &H2
	enuTextAlignCenter = &H6
	enuTextAlignTop = &H0
	enuTextAlignBottom = &H8
	enuTextAlignBaseLine = &H18
	enuTextAlignNoUpdateCP = &H0
	enuTextAlignUpdateCP = &H1
End Enum

<Guid("FF15F411-E83E-4A8D-9594-DEA72AA2EE54")> _
Public Enum enuZOrder
	''' <summary>
	''' With no explicit values these run 0 to 3 from back to front.
	''' </summary>
	enuZOrderBack
	enuZOrderMiddle
	enuZOrderFront
	enuZOrderFrontFront
End Enum

<Guid("6BDF880C-5957-434A-84FC-D58B2CACE8BF")> _
Public Enum enuTrackType
	enuTrackTypeVote = 0
	enuTrackTypeSystem = 1
	enuTrackTypeFilter = 2
End Enum
<Guid("AB24D6D8-EF0F-482E-9181-442E5FC99848")> _
Public Enum enuSystemSignalsMethod
	enuSystemSignalsMethodOFF = 0
	enuSystemSignalsMethodANY = 1
	enuSystemSignalsMethodALL = 2
	enuSystemSignalsMethodPERCENT = 3
End Enum

<Guid("14A429E8-358E-4CE6-A541-ACC62CEFDC15")> _
Public Enum enuTargetMode
	enuNone = 0
	enuLong = 1
	enuShort = 2
	enuAuto = 3
End Enum
<Guid("94198565-FA4C-4AF2-AFAA-4433D62D2D38")> _
Public Enum enuTargetMethod
	enuTargetFibonacci = 0
	enuTargetTirone = 1
	enuTargeFibExtensions = 2
	enuTargetCustom = 3
End Enum

<Guid("E55510E6-66A9-4D63-9E23-BEFC6523078B")> _
Public Enum enuVotingStrategy
	enuVotingStrategyClassicOT = 0
	enuVotingStrategySystemsOnly = 1
	enuVotingStrategyARM2R2 = 2
	enuVotingStrategyARM2R3 = 3
	enuVotingStrategyARM2R4 = 4
End Enum

<Guid("E1B3EC27-827D-4FC8-AEB7-4E3CEC9A0D53")> _
Public Enum enuTradingSession
	enuInvalid = 0
	enuRTH = 1
	enuPreMarket = 2
	enuPostMarket = 3
End Enum

<Guid("531CD823-4328-4773-B8F1-04EEDD6AB3A0")> _
Public Enum enuUnitType
	enuUnitPrice = 1
	''' <summary>
	''' Evaluates to 2.
	''' </summary>
	enuUnitReturn = enuUnitPrice * 2
End Enum


<Guid("08E04043-3FAF-4E1A-A84F-7D01D8F7C2C4")> _
Public Enum enuTrendlineProp As Short
	''' <summary>
	''' Stored as Short; numbering starts at 100 and rises by one, ending with enuInRange at 111.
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

<Guid("3E542E60-0E30-4B30-8578-224504E3050A")> _
Public Enum enuTestPeriodType
	enuTestPeriodTypeFloating = 0
	enuTestPeriodTypeFixed = 1
End Enum

<Guid("E77F50E6-9752-45E2-92BC-3C296EF94BB6")> _
Public Enum enuTerm
	''' <summary>
	''' The three real terms run 0 to 2, with none at -1 outside that range.
	''' </summary>
	enuTermNone = -1
	enuTermShort = 0
	enuTermMedium = 1
	enuTermLong = 2
End Enum
