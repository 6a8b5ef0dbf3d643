' Declares COM-visible enumerations shared across the library for chart quote fields, bar and box
' styles, chart and analysis kinds, and color schemes, plus the scrollbar event delegate. Each
' enum carries a fixed Guid, so its identity in an exported COM type library stays stable. Most
' members rely on implicit numbering, where each is one more than the one before it. Inserting a
' member mid-list therefore shifts every later value that callers or saved settings may hold.
#Region " Common Letter Map/Room Utilities "

<System.Runtime.InteropServices.Guid("F2F55B1B-3519-4595-A1C7-805AD015B8BB")> _
Public Enum enuChartField
    ''' <summary>
    ''' None is -1 so that "no field" never collides with a real field index; Open starts the run at
    ''' 0.
    ''' </summary>
    enuChartFieldNone = -1 'V4.91 (4/12/04)
    enuChartFieldOpen = 0
    enuChartFieldHigh
    enuChartFieldLow
    enuChartFieldLast
    enuChartFieldPrevClose
    enuChartFieldVolume
    enuChartFieldOpenInt
    enuChartFieldNet
    enuChartFieldNetPct
    enuChartField52WeekHigh
    enuChartField52WeekLow
    enuChartFieldTradeTime
    enuChartFieldTradeSize
    enuChartFieldBidIndicator
    enuChartFieldBid
    enuChartFieldAsk
    enuChartFieldBidSize
    enuChartFieldAskSize
    enuChartFieldBidExchange 'v5.00 (1/28/05)
    enuChartFieldAskExchange 'v5.00 (1/28/05)
    enuChartFieldBarOpen
    enuChartFieldBarHigh
    enuChartFieldBarLow
    enuChartFieldBarClose
    enuChartFieldBarPrevClose
    enuChartFieldBarVolume
    enuChartFieldBarNet
    enuChartFieldBarNetPct
    enuChartFieldSymbol
    enuChartFieldCountry
    enuChartFieldExchange
    enuChartFieldType
    'V3.51 7/1
    enuChartFieldClose 'Alias
    enuChartFieldBarEnds

    ''' <summary>
    ''' LastField is pinned to 33, the value BarEnds reaches by implicit numbering; a member added
    ''' after BarEnds would lie above LastField unless this number is raised.
    ''' </summary>
    enuChartFieldLastField = 33
End Enum

#End Region


#Region " Enumerators only "

<System.Runtime.InteropServices.Guid("0F0618E0-8A04-4F22-A845-B82F449ABA8F")> _
Public Enum enuBarPos
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum


<System.Runtime.InteropServices.Guid("4E586FD4-1351-428D-B321-01C76EEFD3DD")> _
Public Enum enuBasketType 'Used for Symbol Baskets
    ''' <summary>
    ''' Numbering starts at 1, so a zero-initialised field of this type holds no named member.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual
End Enum

<System.Runtime.InteropServices.Guid("612240B6-598E-4F5C-807D-C6E209185461")> _
Public Enum enuBoxStyle
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum

<System.Runtime.InteropServices.Guid("9786E30B-BC1E-484E-988E-4FBFE1563F0E")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly
End Enum

<System.Runtime.InteropServices.Guid("59E0E0F3-E8AF-4A5A-A0F0-717A1237BB12")> _
Public Enum enuChartType
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto
End Enum

<System.Runtime.InteropServices.Guid("DE2D1462-E560-41B0-9309-BCCFD1B2A7C8")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines
    enuDPCalculationTypePivotPoints
    enuDPCalculationTypeMedian
    enuDPCalculationTypeSimpleMovAvg
    enuDPCalculationTypeCOTNetLongData
    enuDPCalculationTypePointAndFigure
    enuDPCalculationSWLevels
    enuDPCalculationEquityCurve
    enuDPCalculationOptionPLCurve
    enuDPCalculationWildersPivots
    enuDPCalculationDynamicTarget
End Enum

<System.Runtime.InteropServices.Guid("5400A476-2BC8-47F3-873F-D13C23E269A5")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame
    enuDPConfirmationIndex
    enuDPConfirmationSector
    enuDPConfirmationGroup
    enuDPConfirmationSubGroup
End Enum

#End Region


#Region " General Utility Structures "


'08 Sep, 2010 : Moved from Indicator object
''' <summary>
''' Specifies the chart colors used on Letter Maps and Letter Rooms
''' </summary>
<System.Runtime.InteropServices.Guid("B2EE4833-22A9-4842-8324-2795FAB1E6B3")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    enuChartColorSchemeDark
    ''' <summary>
    ''' ColorLast shares Dark's value (7), so a loop from Custom (1) to ColorLast visits all seven
    ''' schemes; a scheme added after Dark needs this alias moved.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeDark
End Enum


<System.Runtime.InteropServices.Guid("1B87F8F1-FC98-4E29-9634-1AE5230DD573")> _
Public Enum ScrollDirection
    Horizontal
    Vertical
End Enum

''' <summary>
''' Follows the usual sender-plus-arguments event shape, so handlers for scrollbar events must
''' accept ScrollbarEventArgs.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(sender As Object, e As ScrollbarEventArgs)


#End Region
