' Shared enumerations for the charting, trading, data-feed and profile code, most tagged with a
' Guid attribute from System.Runtime.InteropServices so each type keeps a fixed identity when
' exposed through COM. Callers compare, store and exchange these integers directly, so a member's
' number matters more than its name. Some enums build members from a base member (chart zones,
' fulcrum properties, real-time statistics), so changing the base shifts every derived value.
' Others are bit masks meant to be combined with Or and tested with And, and several give two
' members one value to mark the first and last of a range.
Option Strict On

Imports System.Runtime.InteropServices

'/////////////////////////////////////////////////////////////////////////////////////////////////
'// PCDEnumerations.vb
'//     Global OptionTrader Enumeration definitions for use with OptionTrader and OTLib, etc.
'// NOTE: DO NOT change the enumerations

<Guid("9C5AF45E-A0FB-4F0A-B07C-0CAAC3183450")>
Public Enum enuLineFlags As Short
   ''' <summary>
   ''' Backed by Short rather than Integer, so any value added here must fit in -32768 to 32767.
   ''' </summary>
   B = 22
   BF = 38
End Enum

<Guid("3E8C5425-1CCA-4D40-A050-F8F90865B0F7")>
Public Enum enuPlotType
   ''' <summary>
   ''' enuNumPlotTypes is not a plot type. It equals the count of the members before it (0 through
   ''' 7), so it can size an array or bound a loop of 0 To enuNumPlotTypes - 1.
   ''' </summary>
   enuPlotTypeNone = 0
   enuPlotTypeSystem = 1
   enuPlotTypeIndicator = 2
   enuPlotTypeFilter = 3
   enuPlotTypeStops = 4
   enuPlotTypePatterns = 5
   enuPlotTypeTradePlans = 6
   enuPlotTypeMeasurement = 7
   enuNumPlotTypes = 8
End Enum

'*******************************************************/
'*        Chart zone codes, for mouse capture
'*******************************************************/
<Guid("F3AAC0C6-F6A7-4FEA-AB05-03C6783DF867")>
Public Enum enuPCDChartZone
   ''' <summary>
   ''' The two negative codes sit outside every positive zone number, so a zone of -1 or -2 can
   ''' never be mistaken for a plot or scale area.
   ''' </summary>
   enuChartZoneNone = -1
   enuChartZoneSystemPlot = -2

   enuChartZonePricePlot = 1
   enuChartZonePriceScale = 2

   enuChartZoneVolumePlot = 3 '(this also controls the Volume scale)
   enuChartZoneVolumeScale = 4

   enuChartZoneStops = 5 '(placeholder)
   ''' <summary>
   ''' Base for the derived plot and scale zones below. Changing it moves every enuChartZonePlotN
   ''' and enuChartZonePlotScaleN value. The fixed zones 1 to 5 all stay below it.
   ''' </summary>
   enuNumPlotAreas = 16 '// Number of plot areasreplaces

   '// Plot Zones
   enuChartZonePlot1 = enuNumPlotAreas + 1
   ''' <summary>
   ''' Plot zones run from enuNumPlotAreas + 1 to enuNumPlotAreas + 16, which is 17 to 32 with the
   ''' base at 16. For example, Plot1 = 16 + 1 = 17 and Plot16 = 16 + 16 = 32.
   ''' </summary>
   enuChartZonePlot2 = enuNumPlotAreas + 2
   enuChartZonePlot3 = enuNumPlotAreas + 3
   enuChartZonePlot4 = enuNumPlotAreas + 4
   enuChartZonePlot5 = enuNumPlotAreas + 5
   enuChartZonePlot6 = enuNumPlotAreas + 6
   enuChartZonePlot7 = enuNumPlotAreas + 7
   enuChartZonePlot8 = enuNumPlotAreas + 8
   enuChartZonePlot9 = enuNumPlotAreas + 9
   enuChartZonePlot10 = enuNumPlotAreas + 10
   enuChartZonePlot11 = enuNumPlotAreas + 11
   enuChartZonePlot12 = enuNumPlotAreas + 12
   enuChartZonePlot13 = enuNumPlotAreas + 13
   enuChartZonePlot14 = enuNumPlotAreas + 14
   enuChartZonePlot15 = enuNumPlotAreas + 15
   enuChartZonePlot16 = enuNumPlotAreas + 16

   '/// Plot Scale Zones
   enuChartZonePlotScale1 = (enuNumPlotAreas * 2) + 1
   ''' <summary>
   ''' Scale zones run from 2 * 16 + 1 = 33 to 2 * 16 + 16 = 48, so the scale zone for plot n is
   ''' always that plot's zone plus 16. For example, Plot3 = 19 and PlotScale3 = 35.
   ''' </summary>
   enuChartZonePlotScale2 = (enuNumPlotAreas * 2) + 2
   enuChartZonePlotScale3 = (enuNumPlotAreas * 2) + 3
   enuChartZonePlotScale4 = (enuNumPlotAreas * 2) + 4
   enuChartZonePlotScale5 = (enuNumPlotAreas * 2) + 5
   enuChartZonePlotScale6 = (enuNumPlotAreas * 2) + 6
   enuChartZonePlotScale7 = (enuNumPlotAreas * 2) + 7
   enuChartZonePlotScale8 = (enuNumPlotAreas * 2) + 8
   enuChartZonePlotScale9 = (enuNumPlotAreas * 2) + 9
   enuChartZonePlotScale10 = (enuNumPlotAreas * 2) + 10
   enuChartZonePlotScale11 = (enuNumPlotAreas * 2) + 11
   enuChartZonePlotScale12 = (enuNumPlotAreas * 2) + 12
   enuChartZonePlotScale13 = (enuNumPlotAreas * 2) + 13
   enuChartZonePlotScale14 = (enuNumPlotAreas * 2) + 14
   enuChartZonePlotScale15 = (enuNumPlotAreas * 2) + 15
   enuChartZonePlotScale16 = (enuNumPlotAreas * 2) + 16

   '/// Fibonacci lines zones
   enuChartZoneFibST = 49
   ''' <summary>
   ''' The Fibonacci and chevron zones are literal numbers 49 to 52, placed just above the last
   ''' scale zone (48). They are not derived from enuNumPlotAreas. With a base of 17, the scale
   ''' range would end at 17 * 2 + 16 = 50 and reach these values.
   ''' </summary>
   enuChartZoneFibMT = 50
   enuChartZoneFibLT = 51

   '/// Chevron zone
   enuChartZoneChevron = 52
End Enum

<Guid("7C616380-2521-4ACF-BB3F-D7D5C71BB59C")>
Public Enum enuPatternPower
   ''' <summary>
   ''' Off is 0 and the levels run 1 to 5. The toolbar member uses -1, outside that range.
   ''' </summary>
   enuPatternPowerToolbarDefined = -1
   enuPatternPowerOff = 0
   enuPatternPower1 = 1
   enuPatternPower2 = 2
   enuPatternPower3 = 3
   enuPatternPower4 = 4
   enuPatternPower5 = 5
End Enum

<Guid("CDDE4383-2A8B-45DC-817C-9C2DFE45C88E")>
Public Enum enuPatternDirection
   ''' <summary>
   ''' Every member is negative, counting down from -1 to -8 with no gaps.
   ''' </summary>
   enuLongCurrent = -1
   enuLongRecent = -2
   enuLongDistant = -3
   enuShortCurrent = -4
   enuShortRecent = -5
   enuShortDistant = -6
   enuNone = -7
   enuBoth = -8
End Enum

<Guid("F2235A87-E761-478C-9588-8A8DB06384AB")>
Public Enum enuParamType
   enuParamTypeFloat = 0
   enuParamTypeInteger = 1
   enuParamTypeBoolean = 2
   enuParamTypeString = 3
   enuParamTypeEnum = 4
   enuParamTypePeriod = 5
   enuParamTypePlot = 6
End Enum

''' <summary>
''' Consecutive values 0 to 34. These numbers do not line up with enuPCDGraphMode below, so a graph
''' type cannot be cast straight into a mode.
''' </summary>
<Guid("879375FF-C9AF-4205-9822-507DED8C2DD8")>
Public Enum enuGraphType
   enuGraphTypeOther = 0
   enuGraphTypeText = 1
   enuGraphTypeLine = 2
   enuGraphTypeSegment = 3
   enuGraphTypeRay = 4
   enuGraphTypeSupport = 5
   enuGraphTypeSystem = 6
   enuGraphTypeEights = 7
   enuGraphTypeAlert = 8
   enuGraphTypeSignalsArray = 9
   enuGraphTypeSignal = 10
   enuGraphTypeZigZag = 11
   enuGraphTypeFibonacciRetracement = 12
   enuGraphTypeRewardRisk = 13
   enuGraphTypePatternAssistant = 14
   enuGraphTypeChart = 15
   enuGraphTypeEquityCurve = 16
   enuGraphTypeFulcrum = 17
   enuGraphTypeStrategyFinderCurve = 18
   enuGraphTypePitchfork = 19
   enuGraphTypeRegressionChannel = 20
   enuGraphTypeFibonacciArc = 21
   enuGraphTypeGannFan = 22
   enuGraphTypeTironeLevels = 23
   enuGraphTypeCycleLines = 24
   enuGraphTypeFibonacciExt = 25
   enuGraphTypeRectangle = 26
   enuGraphTypeEllipse = 27
   enuGraphTypeArc = 28
   enuGraphTypeParallelLines = 29
   enuGraphTypeArrow = 30
   enuGraphTypeVLine = 31
   enuGraphTypeTarget = 32
   enuGraphTypeInsideRange = 33
   enuGraphTypeOutsideRange = 34
End Enum

<Guid("D49A1838-ADD1-4AC3-B695-1460CC5C5089")>
Public Enum enuGraphProp
   ''' <summary>
   ''' Values run from -9999 to -9992, far below the nonnegative property indices used in this file
   ''' (0 to 12 in enuOutRangeProp, 0 to 9 in enuPitchforkProp, 200 to 228 in enuFulcrumProp).
   ''' Because of that gap, these general graph properties cannot collide with a per-shape property.
   ''' </summary>
   enuGraphPropChartZone = -9999
   enuGraphPropDataPeriod = -9998
   enuGraphPropDataCompression = -9997
   enuGraphType = -9996
   enuGraphActive = -9995
   enuGraphPoints = -9994
   enuGraphTPExchange = -9993
   enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

<Guid("5ACC1823-86E3-469E-B8C1-2A173D57085F")>
Public Enum enuLineStyle
   ''' <summary>
   ''' First aliases Solid (0) and Last aliases DashDotDot (4). A loop from enuLineStyleFirst To
   ''' enuLineStyleLast visits all five styles, and both markers must move if a style is appended.
   ''' </summary>
   enuLineStyleFirst = 0
   enuLineStyleSolid = 0
   enuLineStyleDash = 1
   enuLineStyleDot = 2
   enuLineStyleDashDot = 3
   enuLineStyleDashDotDot = 4
   enuLineStyleLast = 4
End Enum

<Guid("4E359E2A-4647-4564-8499-DC9410221EBC")>
Public Enum enuPCDGraphMode
   ''' <summary>
   ''' The numbering differs from enuGraphType. Retracement is 12 in both, but Pitchfork is 16 here
   ''' and 19 there, and modes such as Delete and the four signal variants have no graph type at
   ''' all.
   ''' </summary>
   enuGraphModeNone = 0
   enuGraphModeLine = 1
   enuGraphModeSupport = 2
   enuGraphModeSegment = 3
   enuGraphModeRay = 4
   enuGraphModeText = 5
   enuGraphModeAlert = 6
   enuGraphModeEights = 7
   enuGraphModeLongSignal = 8
   enuGraphModeReinforcingLongSignal = 9
   enuGraphModeShortSignal = 10
   enuGraphModeReinforcingShortSignal = 11
   enuGraphModeFibonacciRetracement = 12
   enuGraphModeRewardRisk = 13
   enuGraphModeDelete = 14
   enuGraphModeFulcrum = 15
   enuGraphModePitchfork = 16
   enuGraphModeRegressionChannel = 17
   enuGraphModeFibonacciArc = 18
   enuGraphModeGannFan = 19
   enuGraphModeTironeLevels = 20
   enuGraphModeCycleLines = 21
   enuGraphModeFibonacciExt = 22
   enuGraphModeArc = 23
   enuGraphModeEllipse = 24
   enuGraphModeRectangle = 25
   enuGraphModeParallelLines = 26
   enuGraphModeVLine = 27
   enuGraphModeArrow = 28
   enuGraphModeTarget = 29
   enuGraphModeInRange = 30
   enuGraphModeOutRange = 31
End Enum

'*************************************************************************************************/
'// The enumerations below are used by ../appclass and ../profile, and should be kept in sync
'*************************************************************************************************/

'/*******************************************************/
<Guid("CCC97648-3067-42DD-8CFC-2B0A2C846812")>
Public Enum enuPlotScale
   enuPlotScaleCustom = 0
   enuPlotScalePrice = 1
   enuPlotScaleVolume = 2
End Enum

<Guid("06F752CF-5860-451C-9B77-E4E115C6F293")>
Public Enum enuPCDDrawMode
   ''' <summary>
   ''' Sixteen consecutive codes from Black = 1 to White = 16. There is no member for 0.
   ''' </summary>
   enuDrawBlack = 1
   enuDrawNotMergePen = 2
   enuDrawMaskNotPen = 3
   enuDrawNotCopyPen = 4
   enuDrawMaskPenNot = 5
   enuDrawNot = 6
   enuDrawXorPen = 7
   enuDrawNotMaskPen = 8
   enuDrawMaskPen = 9
   enuDrawNotXorPen = 10
   enuDrawNop = 11
   enuDrawMergeNotPen = 12
   enuDrawCopyPen = 13
   enuDrawMergePenNot = 14
   enuDrawMergePen = 15
   enuDrawWhite = 16
End Enum

<Guid("28EFA119-38BB-4520-9790-778ACE7E7DEF")>
Public Enum enuFillStyle
   enuFillStyleTransparent = 1
   enuFillStyleOpaque = 2
End Enum

'/*****************************************************************************************/
<Guid("388AB03B-E53B-4CFB-8C51-E2B92A08DAB5")>
Public Enum enuFulcrumProp
   '// Graph Properties
   enuLinePropTradingCushionWidth = 200
   ''' <summary>
   ''' Every fulcrum property is an offset from enuLinePropTradingCushionWidth (200). The trading
   ''' cushion takes width 200, color 201 and style 202. Starting at 200 keeps these clear of the
   ''' small property indices (0 to 12) used by other shapes in this file.
   ''' </summary>
   enuLinePropTradingCushionColor = enuLinePropTradingCushionWidth + 1
   enuLinePropTradingCushionStyle = enuLinePropTradingCushionWidth + 2

   ''' <summary>
   ''' The fulcrum cushion triple repeats the width, color, style order at 203 to 205.
   ''' </summary>
   enuLinePropFulcrumCushionWidth = enuLinePropTradingCushionWidth + 3
   enuLinePropFulcrumCushionColor = enuLinePropTradingCushionWidth + 4
   enuLinePropFulcrumCushionStyle = enuLinePropTradingCushionWidth + 5

   ''' <summary>
   ''' The fulcrum line itself takes 206 to 208, in the same width, color, style order.
   ''' </summary>
   enuLinePropFulcrumWidth = enuLinePropTradingCushionWidth + 6
   enuLinePropFulcrumColor = enuLinePropTradingCushionWidth + 7
   enuLinePropFulcrumStyle = enuLinePropTradingCushionWidth + 8

   ''' <summary>
   ''' Dates take 209 to 211 and prices take 212 to 214, each with the midpoint last.
   ''' </summary>
   enuLinePropDate1 = enuLinePropTradingCushionWidth + 9
   enuLinePropDate2 = enuLinePropTradingCushionWidth + 10
   enuLinePropDateMid = enuLinePropTradingCushionWidth + 11

   enuLinePropPrice1 = enuLinePropTradingCushionWidth + 12
   enuLinePropPrice2 = enuLinePropTradingCushionWidth + 13
   enuLinePropPriceMid = enuLinePropTradingCushionWidth + 14

   ''' <summary>
   ''' Tag through the cushion active flags occupy 215 to 221.
   ''' </summary>
   enuLinePropTag = enuLinePropTradingCushionWidth + 15
   enuLinePropTradingCushion = enuLinePropTradingCushionWidth + 16
   enuLinePropFulcrumCushion = enuLinePropTradingCushionWidth + 17
   enuLinePropTradingCushionUnit = enuLinePropTradingCushionWidth + 18
   enuLinePropFulcrumCushionUnit = enuLinePropTradingCushionWidth + 19
   enuLinePropTradingCushionActive = enuLinePropTradingCushionWidth + 20
   enuLinePropFulcrumCushionActive = enuLinePropTradingCushionWidth + 21

   ''' <summary>
   ''' The trade-state members continue from 222 to 228. enuLinePropEndTBO, at 200 + 28 = 228, is
   ''' the highest value in this enum.
   ''' </summary>
   enuLinePropATRPeriods = enuLinePropTradingCushionWidth + 22
   enuLinePropTradeCondition = enuLinePropTradingCushionWidth + 23
   enuLinePropDateActivated = enuLinePropTradingCushionWidth + 24
   enuLinePropDateExpired = enuLinePropTradingCushionWidth + 25
   enuLinePropExpired = enuLinePropTradingCushionWidth + 26
   enuLinePropEditingTradingParams = enuLinePropTradingCushionWidth + 27
   enuLinePropEndTBO = enuLinePropTradingCushionWidth + 28

End Enum

''' <summary>
''' There is no Guid attribute, and the values are implicit: Bar 0, Candlestick 1, Close 2, PercentB
''' 3, ElderRay 4. Inserting a member would renumber every member after it.
''' </summary>
Public Enum enuChartType
   enuChartTypeBar
   enuChartTypeCandlestick
   enuChartTypeClose
   enuChartTypePercentB
   enuChartTypeElderRay
End Enum

'// The enumerations above are used by ../appclass and ../profile, and should be kept in sync
'********************************************************************************************/

<Guid("3C290164-D1C4-4546-98F8-C5182833282E")>
Public Enum enuPriceScalePosition
   enuPriceScaleRight = 0
   enuPriceScaleLeft = 1
End Enum

''' <summary>
''' There is no Guid attribute. The values run 0 to 3, with enuDefault = 0.
''' </summary>
Public Enum enuMoneyZoneBoundaries
   enuDefault = 0
   enuWeekly = 1
   enuMonthly = 2
   enuQuartly = 3
End Enum

<Guid("A70C9807-FE85-463E-99EF-2FEBF88928A9")>
Public Enum enuMoneyZoneHistorical
   ''' <summary>
   ''' Values run 0 to 2. enuAll is also a member name in other enums in this file, so qualify it
   ''' with the enum name.
   ''' </summary>
   enuHistorical = 0
   enuCurrent = 1
   enuAll = 2
End Enum

<Guid("1A29B30A-B60D-40D0-A501-0454A4DDC0E6")>
Public Enum enuMoneyZoneUnit
   enuMoneyZoneUnitNone = 0
   enuMoneyZoneUnitTicksPerIncrement = 1
   enuMoneyZoneUnitPointsPerIncrement = 2
   enuMoneyZoneUnitIncrements = 3
End Enum

<Guid("B63AB5E5-4BBD-483B-8384-534BB9AA0750")>
Public Enum enuPriceUnit
   ''' <summary>
   ''' None is 0, so a zero-initialised variable of this type reads as no unit.
   ''' </summary>
   enuPriceUnitNone = 0
   enuPriceUnitATR = 1
   enuPriceUnitPercent = 2
   enuPriceUnitPoints = 3
End Enum

'//*********************************************************************************************/
'// The enumerations below are used by ../nsdde and ../profile, and should be kept in sync
'//
<Guid("FB5C8658-0BCC-4068-95D2-8B83A38CCA3D")>
Public Enum enuMode
   ''' <summary>
   ''' Twelve modes numbered 0 to 11, with STARTUP_MODE = 0.
   ''' </summary>
   STARTUP_MODE = 0
   REAL_MODE = 1
   LAB_MODE = 2
   GAME_MODE = 3
   AUTO_MODE = 4
   WELCOME_MODE = 5
   MARKET_MODE = 6
   SIGNALS_MODE = 7
   TRADES_MODE = 8
   REMOTE_MODE = 9
   SIMULATION_MODE = 10
   HOT_STRATEGY_FINDER_MODE = 11
End Enum

<Guid("933B2F54-8742-4200-9C2C-96A92D9105D9")>
Public Enum enuListRunOptions
   ''' <summary>
   ''' Numbering starts at 1, so a zeroed variable of this type matches neither option.
   ''' </summary>
   enuCurrentList = 1
   enuAllListsInProfile = 2
End Enum

<Guid("E0253289-F6DE-4E7C-A198-F71D8DEE46AE")>
Public Enum enuLockType
   ''' <summary>
   ''' Consecutive values 0 to 5, with the current symbol at 0.
   ''' </summary>
   enuLockSymbolCurrent = 0
   enuLockSymbolSector = 1
   enuLockSymbolGroup = 2
   enuLockSymbolSubGroup = 3
   enuLockSymbolIndex = 4
   enuLockSymbolSymbol = 5
End Enum

<Guid("89C3DD98-447D-4101-A24F-0FB7728511F0")>
Public Enum enuIndicatorType     'STAtypes.dsc
   ''' <summary>
   ''' Unknown is 0, so an unset field reads as unknown. The known kinds run 1 to 8.
   ''' </summary>
   enuIndicatorTypeUnknown = 0
   enuIndicatorTypePriceBased = 1
   enuIndicatorTypePriceEnvelope = 2
   enuIndicatorTypeZeroBased = 3
   enuIndicatorTypeOscillator = 4
   enuIndicatorTypeLevel = 5
   enuIndicatorTypeAccumulation = 6
   enuIndicatorTypeCustomFilter = 7
   enuIndicatorTypeVolumeBased = 8
End Enum


'//**********************************************************************************************/
<Guid("D94DF79B-BC5A-4CF7-AACE-FB3B6C814983")>
Public Enum enuKeyMasks
   ''' <summary>
   ''' Each mask is a distinct power of two, so masks combine with Or and are tested with And. For
   ''' example, Shift plus Ctrl is 1 Or 2 = 3, and 3 And enuAltMask = 0 shows that Alt is not held.
   ''' </summary>
   enuShiftMask = 1
   enuCtrlMask = 2
   enuAltMask = 4
End Enum

'//**********************************************************************************************/
<Guid("9DEEDE27-3EDA-4BC1-9684-D8C04B8D84EE")>
Public Enum enuMouseButtons
   ''' <summary>
   ''' The buttons are bit flags like the key masks. Left plus right is 1 Or 2 = 3, and (3 And
   ''' enuMiddleButton) = 0.
   ''' </summary>
   enuLeftButton = 1
   enuRightButton = 2
   enuMiddleButton = 4
End Enum
'//**********************************************************************************************/
<Guid("A4D7474C-B117-4BD3-A40F-3EFF5BA6EDA9")>
Public Enum enuOrderTransactions  'txntype      Transaction Characteristics
   ''' <summary>
   ''' None is 5 and falls between the trade kinds, so InLong at 6 comes after it. Range checks over
   ''' "real" transactions cannot use a single From/To span.
   ''' </summary>
   enuOrderTransactionsBuy = 1
   enuOrderTransactionsSell = 2          'long sell (ending long position)
   enuOrderTransactionsSellShort = 3     'buy to open
   enuOrderTransactionsCover = 4         'buy to close
   enuOrderTransactionsNone = 5
   enuOrderTransactionsInLong = 6        'sell to open
End Enum

<Guid("CA085B08-564F-4DF1-8048-4C7FA390C898")>
Public Enum enuOrderTimeFrame    'tmframe       s Time/Duration Characteristics
   ''' <summary>
   ''' Durations run 1 to 5, so 0 is not a valid duration.
   ''' </summary>
   enuOrderTimeFrameGoodForDay = 1           '4) Day
   enuOrderTimeFrameGoodTillCancelled = 2    '2) GoodTillCancel
   enuOrderTimeFrameGoodForDayAfterHours = 3           '4) Day plus after hours
   enuOrderTimeFrameGoodTillCancelledAfterHours = 4    '2) GoodTillCancel plus after hours
   enuOrderTimeFrameImmediateOrCancel = 5    '3) AtOpen   - not sure about this
End Enum

<Guid("12FDDC5A-B924-4463-A91F-295366B798A2")>
Public Enum enuOrderModification   ' PROC_ORDMOD()
   ''' <summary>
   ''' Only 0 means success, so a nonzero result always carries an error kind.
   ''' </summary>
   enuOrderModificationSuccess = 0
   enuOrderModificationUnknownError = 1
   enuOrderModificationAlreadyExecuted = 2
   enuOrderModificationUnknownOrder = 3
End Enum

<Guid("32DE2302-519D-452A-B7AE-0EEFF98EE40E")>
Public Enum enuPeriodicity
   ''' <summary>
   ''' Bar kinds that are not time-based use negative values or 0 (Range -2, Volume -1, Ticks 0).
   ''' Time-based kinds run 1 (minutes) to 6 (yearly). Invalid at -100 and All at 255 sit well
   ''' outside both groups.
   ''' </summary>
   enuPeriodInvalid = -100
   enuPeriodRange = -2
   enuPeriodVolume = -1
   enuPeriodTicks = 0
   enuPeriodMinutes = 1
   enuPeriodDaily = 2
   enuPeriodWeekly = 3
   enuPeriodMonthly = 4
   enuPeriodQuarterly = 5
   enuPeriodYearly = 6
   enuPeriodAll = 255
End Enum

<Guid("4377644F-2916-493B-898A-650FC39083A4")>
Public Enum enuPlaceOrderResult    ' PlaceOrder() returns this value
   ''' <summary>
   ''' Success is the only zero value. The pending and pre-submitted states (8 to 10) are also
   ''' nonzero, so a test against Success alone counts them as not succeeded.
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

<Guid("380EA3D9-731B-47EC-A305-6BEE0EB7D33A")>
Public Enum enuProfileMode
   ''' <summary>
   ''' enuInvalid is -1 so that every real mode (0 to 2) stays nonnegative.
   ''' </summary>
   enuInvalid = -1
   enuEOD = 0
   enuRT = 1
   enuTest = 2 '// Includes needQuotesDownloaded check in the game and real start of day validation of License and dll checking
End Enum

<Guid("7C4F95A3-14D0-4B51-A0EA-DC0A122B9184")>
Public Enum enuProfileType
   ''' <summary>
   ''' The member name enuInvalid also appears in enuProfileMode, enuGlobalCurrencyIndicator,
   ''' enuHigherTimeframesMethod and enuPrice, with different values. Always qualify it with its
   ''' enum.
   ''' </summary>
   enuInvalid = -1
   enuStocks = 0
   enuFutures = 1
   enuFunds = 2
End Enum

<Guid("C03EB627-FE86-4E50-87AC-2EEE0DD49E17")>
Public Enum enuRTStartup
   ''' <summary>
   ''' Values run 0 to 2, with enuAlways = 0.
   ''' </summary>
   enuAlways = 0
   enuRTProfile = 1
   enuManual = 2
End Enum

<Guid("709D836A-1ABF-48D5-9F78-F61E7401C355")>
Public Enum enuRTStatistic    'info.dsc  adkRT values applicable to items of oImArray.im_rtbonds
                              '    Sets indexes into array of tags sent in Profile.dos
                              '    not_used  =  0;
   enuRTOpen = 1
   ''' <summary>
   ''' Each statistic is the previous one plus 1, starting from Open = 1: High 2, Low 3, Last 4, and
   ''' so on up to AskTime 22. Inserting a member anywhere in the chain shifts every later index by
   ''' one.
   ''' </summary>
   enuRTHigh = enuRTOpen + 1
   enuRTLow = enuRTHigh + 1
   enuRTLast = enuRTLow + 1
   enuRTPrevClose = enuRTLast + 1
   enuRTBid = enuRTPrevClose + 1
   enuRTAsk = enuRTBid + 1
   enuRTVolume = enuRTAsk + 1
   enuRTOpenInt = enuRTVolume + 1
   enuRTTradeSize = enuRTOpenInt + 1
   enuRTBidSize = enuRTTradeSize + 1
   enuRTAskSize = enuRTBidSize + 1
   enuRTBidExchange = enuRTAskSize + 1
   enuRTAskExchange = enuRTBidExchange + 1
   enuRTTradeTime = enuRTAskExchange + 1
   enuRT52WeekHigh = enuRTTradeTime + 1
   enuRT52WeekLow = enuRT52WeekHigh + 1
   enuRTNet = enuRT52WeekLow + 1
   enuRTNetPct = enuRTNet + 1
   enuRTBidIndicator = enuRTNetPct + 1  ' = 20   ' OB only
   enuRTBidTime = enuRTBidIndicator + 1
   enuRTAskTime = enuRTBidTime + 1
End Enum


<Guid("2DF68145-2210-46FC-8E8A-D74002755A80")>
Public Enum enuField
   ''' <summary>
   ''' Each field is a single bit. Through BidIndicator, the bit for real-time statistic n is 2 ^ (n
   ''' - 1). For example, Last is statistic 4 and its field is 2 ^ 3 = 8, and BidIndicator is
   ''' statistic 20 and its field is 524288 = 2 ^ 19. The pattern breaks after that: SymbolType,
   ''' ExLast and Close have no statistic, and BidTime (statistic 21) uses bit 2 ^ 23.
   ''' </summary>
   enuFieldOpen = 1
   enuFieldHigh = 2
   enuFieldLow = 4
   enuFieldLast = 8
   enuFieldPrevClose = 16
   enuFieldBid = 32
   enuFieldAsk = 64
   enuFieldVolume = 128
   enuFieldOpenInt = 256
   enuFieldTradeSize = 512
   enuFieldBidSize = 1024
   enuFieldAskSize = 2048
   enuFieldBidExchange = 4096
   enuFieldAskExchange = 8192
   enuFieldTradeTime = 16384
   enuField52WeekHigh = 32768
   enuField52WeekLow = 65536
   enuFieldNet = 131072
   enuFieldNetPct = 262144
   enuFieldBidIndicator = 524288
   enuFieldSymbolType = 1048576
   enuFieldExLast = 2097152
   enuFieldClose = 4194304
   enuFieldBidTime = 8388608
   enuFieldAskTime = 16777216

   ''' <summary>
   ''' Integer.MaxValue is 2147483647, which has all 31 low bits set. And-ing a mask with it
   ''' therefore keeps every field bit defined above.
   ''' </summary>
   enuFieldAll = Integer.MaxValue
End Enum

<Guid("0678519E-F031-484A-A3FC-A7296BEFCCFF")>
Public Enum enuFieldType
   ''' <summary>
   ''' Seven storage kinds numbered 0 to 6, with String at 0.
   ''' </summary>
   enuFieldTypeString = 0
   enuFieldTypeDate = 1
   enuFieldTypeBoolean = 2
   enuFieldTypeLong = 3
   enuFieldTypeSingle = 4
   enuFieldTypeDouble = 5
   enuFieldTypeBinary = 6
End Enum

<Guid("F2238EAB-CC45-4422-B5B5-759F261B387C")>
Public Enum enuOutRangeProp As Short
   ''' <summary>
   ''' Backed by Short. The indices are consecutive from 0 to 12, with the shape's point count last.
   ''' </summary>
   enuLinePropStyle = 0
   enuLinePropWidth = 1
   enuLinePropColor = 2
   enuLinePropDate1 = 3
   enuLinePropDate2 = 4
   enuLinePropPrice1 = 5
   enuLinePropPrice2 = 6
   enuLinePropPriceR1 = 7
   enuLinePropPriceR2 = 8
   enuLinePropTag = 9
   enuLinePropAlert = 10
   enuLinePropAlertEnabled = 11
   enuGraphPoints = 12
End Enum


<Guid("D0ED8032-5495-46A9-AB20-6CD5B70DC38A")>
Public Enum enuPriority
   ''' <summary>
   ''' Lower numbers are higher priority. High is 0, and System is 3, the largest value.
   ''' </summary>
   enuPriorityHigh = 0
   enuPriorityNormal = 1
   enuPriorityLow = 2
   enuPrioritySystem = 3
End Enum

<Guid("0790A244-AFF6-469B-8820-D7F15765E269")>
Public Enum enuProcessRequire
   ''' <summary>
   ''' These are bit flags. ALL = 15 = 1 Or 2 Or 4 Or 8 covers only the first four requirements. The
   ''' flags from 16 to 256 must be added separately. For example, ALL Or AllowOnlyOnce = 15 + 32 =
   ''' 47.
   ''' </summary>
   None = 0
   NotInDataEvent = 1
   NotInAnalysisEvent = 2
   SameProfile = 4
   SameMode = 8
   ALL = 15
   AllowDuringExiting = 16
   AllowOnlyOnce = 32
   EmptyCallstack = 64
   NoUserInteraction = 128
   AlwaysRunThroughTheQueue = 256
End Enum



<Guid("B542B2C5-36A8-463F-8CB1-2B704C2B1177")>
Public Enum enuGlobalCurrencyIndicator
   ''' <summary>
   ''' The values are implicit: Invalid 0, Base 1, Counter 2, NotPresent 3.
   ''' </summary>
   enuInvalid
   enuGlobalCurrencyBase
   enuGlobalCurrencyCounter
   enuGlobalCurrencyNotPresent
End Enum 'GlobalCurrencyIndicator

<Guid("9EA872D1-F6F8-449b-8C5C-0773EE6AD95E")>
Public Enum enuHigherTimeframesMethod
   ''' <summary>
   ''' Invalid is 0, so an unset value reads as invalid. The real methods run 1 to 3.
   ''' </summary>
   enuInvalid = 0
   enuAlign = 1
   enuUsePreviousBar = 2
   enuUseCurrentBar = 3
End Enum

<Guid("B5553524-3847-406B-864B-AD431EFF1805")>
Public Enum enuImportType
   ''' <summary>
   ''' Counting continues from -1, so Excel is 0, MDB 1 and Text 2. NUMBER_IMPORT_TYPES is then 3,
   ''' the count of valid types, and can bound a loop of 0 To NUMBER_IMPORT_TYPES - 1.
   ''' </summary>
   enuImportInvalid = -1
   enuImportTypeExcel
   enuImportTypeMDB
   enuImportTypeText
   NUMBER_IMPORT_TYPES
End Enum

<Guid("E0C25400-7D28-4F90-94B7-136C1166A0C5")>
Public Enum enuNeuralNetworkPass
   ''' <summary>
   ''' The values are implicit and run 0 (Analyze) to 5 (TrainPerSymbol).
   ''' </summary>
   enuAnalyze
   enuCollectDataInitialize
   enuCollectData
   enuCollectDataFinalize
   enuTrain
   enuTrainPerSymbol
End Enum


<Guid("4FBF7260-EF60-4F4F-9B34-780267AC8BA1")>
Public Enum enuNSTimeZone
   ''' <summary>
   ''' First and System are both 0, and each following zone counts up by one from there. The
   ''' trailing number on each line is one more than the member's value, so Dateline is 1 and Tonga
   ''' is 74.
   ''' </summary>
   enuTZInvalid = -1
   enuTZFirst = 0
   enuTZSystem = 0              '1 - AltusPoint
   enuTZDateline                '2 - CQG
   enuTZSamoa                   '3 - AltusPoint, eSignal, Logical Information Machines, Dalriza, OpenTick
   enuTZHawaiian                '4 - eSignal
   enuTZAlaskan                 '5 - AltusPoint
   enuTZPacific                 '6 - AltusPoint, Bloomberg, CQG, eSignal, Logical Information Machines, Premier Data Feed, Pristine, Signal, Zecco
   enuTZMountain                '7 - AltusPoint, eSignal, Logical Information Machines, Premier Data Feed
   enuTZUSArizona               '8 - AltusPoint
   enuTZCanadaCentral           '9 - AltusPoint, eSignal
   enuTZCentral                 '10- AltusPoint, c2, CQG, eSignal, Logical Information Machines, Dalriza, OpenTick, Premier Data Feed, Signal
   enuTZMexico                  '11- CQG, eSignal
   enuTZCentralAmerica          '12- AltusPoint
   enuTZEastern                 '13- AltusPoint, c2, Bloomberg, CQG, eSignal, Logical Information Machines, Dalriza, OpenTick, Pristine, Signal
   enuTZSAPacific               '14- eSignal
   enuTZUSIndiana               '15- AltusPoint
   enuTZAtlantic                '16- AltusPoint, eSignal, OpenTick, Premier Data Feed, Pristine, Signal
   enuTZSAWestern               '17- eSignal
   enuTZPacificSA               '18- AltusPoint
   enuTZNewfoundland            '19- AltusPoint, eSignal
   enuTZESouthAmerica           '20- AltusPoint, CQG, OpenTick, Premier Data Feed
   enuTZSAEastern               '21- CQG,
   enuTZGreenland               '22- AltusPoint
   enuTZMidAtlantic             '23- AltusPoint
   enuTZAzores                  '24- AltusPoint
   enuTZCapeVerde               '25- AltusPoint
   enuTZGMT         'GREENWICH MEAN TIME '26- AltusPoint, eSignal, Logical Information Machines, Dalriza, Premier Data Feed, Pristine, Zecco
   enuTZGreenwich               '27- eSignal
   enuTZCentralEurope           '28- AltusPoint
   enuTZRomance                 '29- AltusPoint
   enuTZCentralEuropean         '30- AltusPoint
   enuTZWEurope                 '31- AltusPoint,  eSignal
   enuTZWCentralAfrica          '32- AltusPoint, eSignal
   enuTZSouthAfrica             '33- eSignal
   enuTZEEurope                 '34- AltusPoint
   enuTZGTB                     '35- AltusPoint, eSignal
   enuTZIsrael                  '36- AltusPoint, eSignal
   enuTZEgypt                   '37- AltusPoint
   enuTZFLE                     '38- AltusPoint
   enuTZEAfrica                 '39- AltusPoint
   enuTZRussian                 '40- AltusPoint
   enuTZIran                    '41- AltusPoint
   enuTZCaucasus                '42- AltusPoint
   enuTZArab                    '43- AltusPoint
   enuTZArabian                 '44- eSignal
   enuTZArabic                  '45- eSignal
   enuTZAfghanistan             '46- AltusPoint
   enuTZWestAsia                '47- AltusPoint
   enuTZEkaterinburg            '48- AltusPoint
   enuTZIndia                   '49- AltusPoint, eSignal
   enuTZNepal                   '50- eSignal
   enuTZSriLanka                '51- AltusPoint, eSignal
   enuTZCentralAsia             '52- AltusPoint, eSignal
   enuTZNCentralAsia            ''53- AltusPoint
   enuTZMyanmar                 ''54- AltusPoint, eSignal
   enuTZSEAsia                  ''55- AltusPoint
   enuTZNorthAsia               ''56- AltusPoint
   enuTZNorthAsiaEast           ''57- eSignal
   enuTZTaipei                  ''58- AltusPoint
   enuTZWAustralia              ''59- AltusPoint, eSignal
   enuTZChina                   ''60- AltusPoint, Bloomberg, CQG, eSignal, Logical Information Machines, Dalriza, Pristine, Signal
   enuTZSingapore               ''61- AltusPoint, eSignal
   enuTZTokyo                   ''62- AltusPoint, Bloomberg, CQG, eSignal, Logical Information Machines
   enuTZYakutsk                 ''63- AltusPoint
   enuTZKorea                   ''64- AltusPoint, eSignal
   enuTZCenAustralia            ''65- AltusPoint
   enuTZAUSCentral              ''66- AltusPoint
   enuTZAUSEastern              ''67- AltusPoint
   enuTZWestPacific             ''68- AltusPoint
   enuTZVladivostok             ''69- AltusPoint
   enuTZTasmania                ''70- AltusPoint
   enuTZEAustralia              ''71- eSignal
   enuTZCentralPacific          ''72- AltusPoint
   enuTZFiji                    ''73- AltusPoint, eSignal
   enuTZNewZealand              ''74- AltusPoint, eSignal
   enuTZTonga                   ''75- eSignal
   ''' <summary>
   ''' Last aliases Tonga (74), so a loop from enuTZFirst To enuTZLast visits 75 zones. A zone added
   ''' after Tonga needs Last moved with it.
   ''' </summary>
   enuTZLast = enuTZTonga
End Enum

<Guid("4045B1C2-1D40-4DB3-AB3D-19A43DBE2C39")>
Public Enum enuPCDPalette
   ''' <summary>
   ''' Thirty-one consecutive entries from 0 to 30, with no gaps.
   ''' </summary>
   enuPalPrice = 0
   enuPalVolume = 1
   enuPalScale = 2
   enuPalScaleText = 3
   enuPalBackground = 4
   enuPalGridlines = 5
   enuPalAsstlines = 6
   enuPalAsstbuytag = 7
   enuPalAsstselltag = 8
   enuPalOverlayplot = 9
   enuPalSysplot1 = 10
   enuPalSysplot2 = 11
   enuPalSysplot3 = 12
   enuPalSysplot4 = 13
   enuPalSysplot5 = 14
   enuPalBorder = 15
   enuPalSigLong = 16
   enuPalSigShort = 17
   enuPalSigExit = 18
   enuPalSidTxt = 19
   enuPalSidTxtSel = 20
   enuPalPcdMarkBT = 21
   enuPalGraphText = 22
   enuPalGraphLine = 23
   enuPalGraphAlert = 24
   enuPalGraphEights = 25
   enuPalSysGenEntry = 26
   enuPalSysGenExit = 27
   enuPalSysConfirmEntry = 28
   enuPalSysConfirmExit = 29
   enuPalSysBlue = 30
End Enum

<Guid("0284E449-9B47-424A-A1A7-A76E0E94A661")>
Public Enum enuPitchforkProp
   ''' <summary>
   ''' Consecutive indices 0 to 9, covering the three anchor points (dates 3 to 5, prices 6 to 8)
   ''' and then the tag.
   ''' </summary>
   enuLinePropLineWidth = 0
   enuLinePropLineColor = 1
   enuLinePropLinetyle = 2
   enuLinePropDate1 = 3
   enuLinePropDate2 = 4
   enuLinePropDate3 = 5
   enuLinePropPrice1 = 6
   enuLinePropPrice2 = 7
   enuLinePropPrice3 = 8
   enuLinePropTag = 9
End Enum

<Guid("2F2ADB87-D837-46FB-AF0A-E7AC70D532E1")>
Public Enum enuPivotPointType
   enuPeak = 0
   enuValley = 1
   enuAny = 2
End Enum

<Guid("1683E5D8-A99C-4015-85CD-B27A884E10A2")>
Public Enum enuPositionUnit
   enuDollars = 0
   enuShares = 1
End Enum

<Guid("DDD28E8A-9420-46C5-9623-4E048F7B3E68")>
Public Enum enuPrice
   ''' <summary>
   ''' There is no member for 0. Invalid is -1, and the price fields run 1 to 6.
   ''' </summary>
   enuInvalid = -1
   enuOpen = 1
   enuHigh = 2
   enuLow = 3
   enuClose = 4
   enuVolume = 5
   enuOpenInterest = 6
End Enum

<Guid("8508592E-35AF-41B8-9CDB-A89EC230440D")>
Public Enum enuRTStatusCode
   ''' <summary>
   ''' Only the first four values are explicit. Logoff continues at 3, and the rest count up to
   ''' Reconnecting = 14. Failure is the only negative code.
   ''' </summary>
   enuRTFailure = -1
   enuRTNotInitialized = 0
   enuRTSuccess = 1
   enuRTServerClosed = 2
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

Public Enum enuFilledPriceType
   ''' <summary>
   ''' There is no Guid attribute. The values are implicit after Close = 0: Open 1, Stop 2, Limit 3.
   ''' </summary>
   FilledWithClose = 0
   FilledWithOpen
   FilledWithStop
   FilledWithLimit
End Enum
<Guid("AE51C0E6-2E79-4636-82B9-14CDADBB4E0F")>
Public Enum enuGroupVotingMethod
   ''' <summary>
   ''' Methods run 1 to 3, so 0 is not a member.
   ''' </summary>
   enuMajority = 1
   enuAll = 2
   enuPercentage = 3
End Enum
<Guid("A8CF94C5-B920-401D-A8B7-63FB1EFD6962")>
Public Enum enuPortSimCompareField
   ''' <summary>
   ''' Start aliases None (0) and End aliases Strategy (16). A loop from enuStart To enuEnd
   ''' therefore visits 17 values, including the None slot.
   ''' </summary>
   enuNone = 0
   enuStart = 0
   enuLongShort = 1
   enuSymbol = 2
   enuExchange = 3
   enuAdvisor = 4
   enuBTHR = 5
   enuBTAPR = 6
   enuBTNumLongs = 7
   enuBTNumShorts = 8
   enuBTNumTrades = 9
   enuBTNumProfitableLongs = 10
   enuBTNumProfitableShorts = 11
   enuBTNumProfitableTrades = 12
   enuBTNetProfit = 13
   enuBTAvgProfitPerTrade = 14
   enuBTNumDaysInTrade = 15
   enuStrategy = 16
   enuEnd = 16
End Enum

<Guid("1E4DF2A1-329F-42D1-8774-244954551C6B")>
Public Enum enuMousePointers
   ''' <summary>
   ''' The members are not in numeric order. Their values fill 0 to 15 with no gaps, and Custom
   ''' stands apart at 99.
   ''' </summary>
   enuArrow = 1
   enuArrowHourGlass = 13
   enuArrowQuestion = 14
   enuCrossHair = 2
   enuCustom = 99
   enuDefault = 0
   enuHourGlass = 11
   enuIBeam = 3
   enuIconPointer = 4
   enuNoDrop = 12
   enuSizeAll = 15
   enuSizeNESW = 6
   enuSizeNS = 7
   enuSizeNWSE = 8
   enuSizePointer = 5
   enuSizeWE = 9
   enuUpArrow = 10
End Enum
Public Enum enuPairRatioDateType
      ''' <summary>
      ''' There is no Guid attribute. The values run 0 to 3 in declaration order.
      ''' </summary>
      BacketestEnd = 0
      FloatDate = 1
      Current = 2
      Dynamic = 3
End Enum
