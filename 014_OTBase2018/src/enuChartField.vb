' Numbers the quote, bar and symbol fields for charts from Open = 0 upward, with None = -1 marking
' no field.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("16CFC7D5-E9C4-4EE4-A850-0DF3971AFB2A")> _
Public Enum enuChartField
    enuChartFieldNone = -1
    enuChartFieldOpen
    enuChartFieldHigh
    enuChartFieldLow
    enuChartFieldLast
    enuChartFieldPrevClose
    enuChartFieldVolume
    enuChartFieldOpenInt
    enuChartFieldNet
    enuChartFieldNetPct
    enuChartField52WeekHigh  'Indicators
    enuChartField52WeekLow
    enuChartFieldTradeTime
    enuChartFieldTradeSize
    enuChartFieldBidIndicator
    enuChartFieldBid
    enuChartFieldAsk
    enuChartFieldBidSize
    enuChartFieldAskSize
    enuChartFieldBidExchange
    enuChartFieldAskExchange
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

    'Chart Plotting Needs:
    enuChartFieldClose
    ''' <summary>
    ''' Counting from Open = 0, BarEnds lands on 33, so enuChartFieldLastField = 33 equals BarEnds
    ''' rather than lying one past it. A loop to LastField inclusive therefore covers every field.
    ''' </summary>
    enuChartFieldBarEnds
    '*********************
    enuChartFieldLastField = 33
End Enum
