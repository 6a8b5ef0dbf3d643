' Gives each drawing tool its own names for the numeric property ids passed through GetProperties
' and SetProperties, so that a tool and its senders agree by value rather than by name. The
' generic members copy the host's enuGraphProp or enuFulcrumProp values, so they move whenever the
' host renumbers. The line and tool-only members are literals, so they stay fixed. Every enum is
' declared As Short, so any copied host value must fit in a Short or the file will not compile.
' The same number can carry different meanings in different enums, so an id means something only
' together with the tool that receives it.
Option Explicit On

Imports EldeLin

' Property ids that the drawing tools answer in GetProperties/SetProperties. Generic ids take
' the host's enuGraphProp values (-9999 and up); line ids take the host's trendline set (style 100,
' width 101, colour 102, dates 103/104, prices 105/106, tag 107, alert 108/109, in range 111),
' which frmTrendLineSet also sends; ids a tool alone uses follow from 112. Each enum holds only
' the members its tool uses.

Public Enum GRAPH_PROP As Short
    enuChartZone = enuGraphProp.enuGraphPropChartZone
    enuPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuCompression = enuGraphProp.enuGraphPropDataCompression
    enuType = enuGraphProp.enuGraphType
    enuShowOnChart = enuGraphProp.enuGraphActive
    enuTPExchange = enuGraphProp.enuGraphTPExchange
    ''' <summary>
    ''' The Fulcrum cushion, line, date, price and state members take their values from
    ''' enuFulcrumProp rather than from literals, so this enum always mirrors that host enum member
    ''' for member.
    ''' </summary>
    enuTradingCushionWidth = enuFulcrumProp.enuLinePropTradingCushionWidth
    enuTradingCushionColor = enuFulcrumProp.enuLinePropTradingCushionColor
    enuTradingCushionStyle = enuFulcrumProp.enuLinePropTradingCushionStyle
    enuFulcrumCushionWidth = enuFulcrumProp.enuLinePropFulcrumCushionWidth
    enuFulcrumCushionColor = enuFulcrumProp.enuLinePropFulcrumCushionColor
    enuFulcrumCushionStyle = enuFulcrumProp.enuLinePropFulcrumCushionStyle
    enuFulcrumWidth = enuFulcrumProp.enuLinePropFulcrumWidth
    enuFulcrumColor = enuFulcrumProp.enuLinePropFulcrumColor
    enuFulcrumStyle = enuFulcrumProp.enuLinePropFulcrumStyle
    enuDateStart = enuFulcrumProp.enuLinePropDate1
    enuDateEnd = enuFulcrumProp.enuLinePropDate2
    enuDateMid = enuFulcrumProp.enuLinePropDateMid
    enuPriceStart = enuFulcrumProp.enuLinePropPrice1
    enuPriceEnd = enuFulcrumProp.enuLinePropPrice2
    enuPriceMid = enuFulcrumProp.enuLinePropPriceMid
    enuTag = enuFulcrumProp.enuLinePropTag
    enuTradingCushion = enuFulcrumProp.enuLinePropTradingCushion
    enuFulcrumCushion = enuFulcrumProp.enuLinePropFulcrumCushion
    enuTradingCushionUnit = enuFulcrumProp.enuLinePropTradingCushionUnit
    enuFulcrumCushionUnit = enuFulcrumProp.enuLinePropFulcrumCushionUnit
    enuTradingCushionActive = enuFulcrumProp.enuLinePropTradingCushionActive
    enuFulcrumCushionActive = enuFulcrumProp.enuLinePropFulcrumCushionActive
    enuATRPeriods = enuFulcrumProp.enuLinePropATRPeriods
    enuTradeCondition = enuFulcrumProp.enuLinePropTradeCondition
    enuDateActivated = enuFulcrumProp.enuLinePropDateActivated
    enuDateExpired = enuFulcrumProp.enuLinePropDateExpired
    enuExpired = enuFulcrumProp.enuLinePropExpired
    enuEditing = enuFulcrumProp.enuLinePropEditingTradingParams
    enuDateExpiredTBO = enuFulcrumProp.enuLinePropEndTBO
    ''' <summary>
    ''' This is the only literal in GRAPH_PROP. Every other member follows a host enum, but this
    ''' value stays put if the host enums are renumbered.
    ''' </summary>
    enuLogScale = 229
End Enum

' CDrawTarget, CDrawVLine
Public Enum enuGraphProperties As Short
    enuChartZone = enuGraphProp.enuGraphPropChartZone
    enuPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuCompression = enuGraphProp.enuGraphPropDataCompression
    enuGraphType = enuGraphProp.enuGraphType
    enuGraphPoints = enuGraphProp.enuGraphPoints
    enuTPExchange = enuGraphProp.enuGraphTPExchange
    enuShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    ''' <summary>
    ''' These literals repeat the shared trendline set from 100 to 107. Changing one breaks the
    ''' match with the ids that frmTrendLineSet and the host send.
    ''' </summary>
    enuLineStyle = 100
    enuLineWidth = 101
    enuColor = 102
    enuX1 = 103
    enuX2 = 104
    enuY1 = 105
    enuY2 = 106
    enuTAG = 107
    ''' <summary>
    ''' The tool-only range starts at 112, so 112 means RealLine here, Protected in enuProperty,
    ''' GraphX3 in enuPCDPropertyID and DPIndex in enuGraphPropId.
    ''' </summary>
    enuRealLine = 112
    enuTrue3D = 113
    enuSymbol = 114
    enuSymbolType = 115
    enuShowFullLine = 116
End Enum

' CDrawRectangle
Public Enum enuProperty As Short
    enuPropChartZone = enuGraphProp.enuGraphPropChartZone
    enuPropPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuPropCompression = enuGraphProp.enuGraphPropDataCompression
    enuPropGraphType = enuGraphProp.enuGraphType
    enuPropGraphPoints = enuGraphProp.enuGraphPoints
    enuPropExchange = enuGraphProp.enuGraphTPExchange
    enuPropShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuPropLineStyle = 100
    enuPropLineWidth = 101
    enuPropColor = 102
    enuPropX1 = 103
    enuPropX2 = 104
    enuPropY1 = 105
    enuPropY2 = 106
    enuPropTag = 107
    ''' <summary>
    ''' This enum takes 111 (in range) from the trendline set but none of 108 to 110.
    ''' </summary>
    enuPropInRange = 111
    enuPropProtected = 112
    enuPropRealLine = 113
    enuPropWidth = 114
    enuPropHeight = 115
End Enum

' CDrawFibonacciExt
Public Enum enuPCDPropertyID As Short
    enuPCDChartZone = enuGraphProp.enuGraphPropChartZone
    enuPCDPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuPCDCompression = enuGraphProp.enuGraphPropDataCompression
    enuPCDGraphType = enuGraphProp.enuGraphType
    enuPCDTradeExchange = enuGraphProp.enuGraphTPExchange
    enuPCDShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuPCDLineStyle = 100
    enuPCDLineWidth = 101
    enuPCDForeColor = 102
    enuPCDGraphX1 = 103
    enuPCDGraphX2 = 104
    enuPCDGraphY1 = 105
    enuPCDGraphY2 = 106
    enuPCDTag = 107
    ''' <summary>
    ''' The third anchor point takes the first two tool-only slots, 112 for its date and 113 for its
    ''' price, after the shared pair from 103 to 106.
    ''' </summary>
    enuPCDGraphX3 = 112
    enuPCDGraphY3 = 113
    enuPCDInnerHWND = 114
    enuPCDOuterHWND = 115
End Enum

' CDrawTrendline, CDrawTironeLevels
Public Enum enuGraphPropId As Short
    nChartZone = enuGraphProp.enuGraphPropChartZone
    nPeriod = enuGraphProp.enuGraphPropDataPeriod
    nCompression = enuGraphProp.enuGraphPropDataCompression
    nGraphType = enuGraphProp.enuGraphType
    sExchange = enuGraphProp.enuGraphTPExchange
    bShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    lLineStyle = 100
    lLineWidth = 101
    lColor = 102
    dX1 = 103
    dX2 = 104
    fY1 = 105
    fY2 = 106
    lTag = 107
    ''' <summary>
    ''' These are the trendline set's alert pair, 108 and 109. This enum and enuGDProp are the only
    ''' ones here that carry both.
    ''' </summary>
    bAlert = 108
    bEnabled = 109
    lDPIndex = 112
    sSymbol = 113
End Enum

' CDrawOutsideRange
Public Enum enuChartDrawProperty As Short
    enuChartZone = enuGraphProp.enuGraphPropChartZone
    enuPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuComp = enuGraphProp.enuGraphPropDataCompression
    enuGraphType = enuGraphProp.enuGraphType
    enuPatternPoints = enuGraphProp.enuGraphPoints
    enuExchange = enuGraphProp.enuGraphTPExchange
    enuShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuLineStyle = 100
    enuLineWidth = 101
    enuColor = 102
    ''' <summary>
    ''' The names break the X/Y pattern of the other enums, but the values still follow the shared
    ''' set: enudY1 holds 104, the second-date id, and enufY1 holds 105, the first-price id.
    ''' </summary>
    enudX1 = 103
    enudY1 = 104
    enufY1 = 105
    enufY2 = 106
    enulTag = 107
    enufYR1 = 112
    enufYR2 = 113
    enuOutsideRangeRT = 114
End Enum

' CDrawCycleLines
Public Enum enuPropertyValue As Short
    pvChartZone = enuGraphProp.enuGraphPropChartZone
    pvPeriod = enuGraphProp.enuGraphPropDataPeriod
    pvCompression = enuGraphProp.enuGraphPropDataCompression
    pvGraphType = enuGraphProp.enuGraphType
    pvExchange = enuGraphProp.enuGraphTPExchange
    pvShowAcrossTimeFrames = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    pvLineStyle = 100
    pvLineWidth = 101
    pvForeColor = 102
    pvX1 = 103
    pvX2 = 104
    pvY1 = 105
    pvY2 = 106
    pvTag = 107
    ''' <summary>
    ''' The automatic and manual settings take the first two tool-only ids, 112 and 113.
    ''' </summary>
    pvAutoSettings = 112
    pvManualSettings = 113
End Enum

' CDrawRewardRisk: line and Eights-style ids (extend lines, price labels and width as in
' CDrawEights.enuEightsProp, which frmTrendLineSet sends to both tools).
Public Enum enuGraphProps As Short
    ''' <summary>
    ''' This enum holds no generic ids. CDrawRewardRisk takes those from enuGeneralProps, so a
    ''' lookup by value needs both enums.
    ''' </summary>
    enuGraphPropLineStyle = 100
    enuGraphPropLineWidth = 101
    enuGraphPropColor = 102
    enuGraphPropX1 = 103
    enuGraphPropX2 = 104
    enuGraphPropY1 = 105
    enuGraphPropY2 = 106
    enuGraphPropTag = 107
    ''' <summary>
    ''' These ids sit below 100, so they cannot collide with the shared line ids from 100 to 107 in
    ''' the same tool.
    ''' </summary>
    enuGraphPropExtendLines = 51
    enuGraphPropPriceLabels = 52
    enuGraphPropWidth = 53
    enuGraphPropScaleType = 58
End Enum

' CDrawRewardRisk: generic ids.
Public Enum enuGeneralProps As Short
    enuPropZone = enuGraphProp.enuGraphPropChartZone
    enuPropPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuPropCompression = enuGraphProp.enuGraphPropDataCompression
    enuPropExchange = enuGraphProp.enuGraphTPExchange
    enuPropShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
End Enum

' CDrawGannFan (its generic ids are modGraphMain.enuGraphPropIds).
Public Enum enuGraphSettings As Short
    ''' <summary>
    ''' Of the generic ids, only the graph type appears here. The others come from
    ''' modGraphMain.enuGraphPropIds, as the comment above says.
    ''' </summary>
    enuGraphType = enuGraphProp.enuGraphType
    enuLineStyle = 100
    enuLineWidth = 101
    enuColor = 102
    enuX1 = 103
    enuX2 = 104
    enuY1 = 105
    enuY2 = 106
    enuTag = 107
    enuIsEmpty = 112
End Enum

' CDrawEights: line ids (its own ids are CDrawEights.enuEightsProp, 50 and up).
Public Enum enuGDProp As Short
    ''' <summary>
    ''' The line ids from 100 to 109 include the alert pair. The generic ids for the same tool are
    ''' kept apart in enuOGProp.
    ''' </summary>
    enuLineStyle = 100
    enuLineWidth = 101
    enuColor = 102
    enuX1 = 103
    enuX2 = 104
    enuY1 = 105
    enuY2 = 106
    enuTag = 107
    enuAlertOn = 108
    enuAlertEnabled = 109
End Enum

' CDrawEights: generic ids. The scale type answers the ids 11 and 12 that frmTrendLineSet
' sends (CDrawEights.enuScaleType), as CDrawRewardRisk does.
Public Enum enuOGProp As Short
    enuPGrID = enuGraphProp.enuGraphPropChartZone
    enuTimeFr = enuGraphProp.enuGraphPropDataPeriod
    enuCompression = enuGraphProp.enuGraphPropDataCompression
    enuTPExchange = enuGraphProp.enuGraphTPExchange
    enuShowMultiTF = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    ''' <summary>
    ''' These two literals sit far from both the generic range and the line range, so they overlap
    ''' neither.
    ''' </summary>
    enuScaleType = 11
    enuScalingType = 12
End Enum

' CDrawRegressionChannel
Public Enum enuTrendLinesPropId As Short
    enuChartZone = enuGraphProp.enuGraphPropChartZone
    enuPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuCompression = enuGraphProp.enuGraphPropDataCompression
    enuGraphType = enuGraphProp.enuGraphType
    enuTPExchange = enuGraphProp.enuGraphTPExchange
    enuShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuDaysVisible = 112
    enuSymbol = 113
End Enum

' CDrawParallelLines
Public Enum enuSettings As Short
    enuChartZone = enuGraphProp.enuGraphPropChartZone
    enuPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuCompression = enuGraphProp.enuGraphPropDataCompression
    enuGraphType = enuGraphProp.enuGraphType
    enuTPExchange = enuGraphProp.enuGraphTPExchange
    enuAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuAutoAdjust = 112
    enuSymbol = 113
End Enum

' CDrawSignal: generic ids (its own ids are CDrawSignal.enuSignalProp, 0 to 6).
Public Enum enuPCDProperty As Short
    enuPCDPropChartZone = enuGraphProp.enuGraphPropChartZone
    enuPCDPropPeriod = enuGraphProp.enuGraphPropDataPeriod
    enuPCDPropCompression = enuGraphProp.enuGraphPropDataCompression
    enuPCDPropTradeExchange = enuGraphProp.enuGraphTPExchange
    enuPCDPropShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    enuPropDP = 112
    enuPCDPropChartSymbol = 113
    enuPCDPropChartType = 114
End Enum

' CDrawFibonacciArc: line ids.
Public Enum enuPCDGraphLine As Short
    PCDLINE_LINESTYLE = 100
    PCDLINE_LINEWIDTH = 101
    PCDLINE_COLOR = 102
    PCDLINE_X1 = 103
    PCDLINE_X2 = 104
    PCDLINE_Y1 = 105
    PCDLINE_Y2 = 106
    PCDLINE_TAG = 107
End Enum

' CDrawFibonacciArc: generic ids.
Public Enum enuPCDGraphGeneric As Short
    PCDGRA_CHART_ZONE = enuGraphProp.enuGraphPropChartZone
    PCDGRA_PERIODICITY = enuGraphProp.enuGraphPropDataPeriod
    PCDGRA_COMPRESSION = enuGraphProp.enuGraphPropDataCompression
    PCDGRA_GRAPH_TYPE = enuGraphProp.enuGraphType
    PCDGRA_EXCHANGE = enuGraphProp.enuGraphTPExchange
    PCDGRA_SAT = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    PCDGRA_SYMBOL = 112
    PCDGRA_INVESTOR_MODE = 113
End Enum

' frmTrendLineSet: the line ids it sends to every tool.
Public Enum TrendVectorProperty As Short
    ''' <summary>
    ''' A tool that answers these four ids must keep the same values in its own enum. Renumbering
    ''' 100, 101, 102 or 108 anywhere stops that tool from receiving what frmTrendLineSet sets.
    ''' </summary>
    Style = 100
    LineWidth = 101
    LineColor = 102
    Alerts = 108
End Enum

' Scale handle for IOTPicture.DrawScale (and the width argument of IOTPicture.Line): 0 is
' device pixels, as the other callers pass.
Public Enum enuScales
    ''' <summary>
    ''' This enum has no As Short, so its underlying type is Integer, unlike the property-id enums
    ''' in this file.
    ''' </summary>
    enuScaleScreen = 0
End Enum

' CDrawEllipse: generic ids.
Public Enum nPropIdFixed As Short
    nPropId_ChartZone = enuGraphProp.enuGraphPropChartZone
    nPropId_Period = enuGraphProp.enuGraphPropDataPeriod
    nPropId_Compression = enuGraphProp.enuGraphPropDataCompression
    nPropId_GraphType = enuGraphProp.enuGraphType
    nPropId_Exchange = enuGraphProp.enuGraphTPExchange
    nPropId_ShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    ''' <summary>
    ''' These two literals sit inside the generic range of -9999 and up. They are fixed here rather
    ''' than copied from enuGraphProp.
    ''' </summary>
    nPropId_PHCurrentPeriodicity = -9991
    nPropId_ZoomFactor = -9990
End Enum

' CDrawPitchfork names its property ids unqualified.
Friend Module modPitchforkPropIds
    ''' <summary>
    ''' Module members can be used without qualification inside the assembly. Friend constants
    ''' therefore let CDrawPitchfork write these names bare, while the values still follow
    ''' enuGraphProp and the shared line set.
    ''' </summary>
    Friend Const enuPropChartZone As Short = enuGraphProp.enuGraphPropChartZone
    Friend Const enuPropPeriodicity As Short = enuGraphProp.enuGraphPropDataPeriod
    Friend Const enuPropCompression As Short = enuGraphProp.enuGraphPropDataCompression
    Friend Const enuPropGraphType As Short = enuGraphProp.enuGraphType
    Friend Const enuPropExchange As Short = enuGraphProp.enuGraphTPExchange
    Friend Const enuPropShowAcrossTimeframes As Short = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
    Friend Const enuPropLineStyle As Short = 100
    Friend Const enuPropWidth As Short = 101
    Friend Const enuPropColor As Short = 102
    Friend Const enuPropP1x As Short = 103
    Friend Const enuPropP2x As Short = 104
    Friend Const enuPropP1y As Short = 105
    Friend Const enuPropP2y As Short = 106
    Friend Const enuPropTag As Short = 107
    Friend Const enuPropP3x As Short = 112
    Friend Const enuPropP3y As Short = 113
    ''' <summary>
    ''' The bar width and dash scale follow the two points, taking the tool-only slots 114 and 115
    ''' after the third point's 112 and 113.
    ''' </summary>
    Friend Const enuPropBarWidth As Short = 114
    Friend Const enuPropLineDashScale As Short = 115
End Module
