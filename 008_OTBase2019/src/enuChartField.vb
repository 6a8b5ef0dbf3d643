' Numbers every chart field from -1 to 33: quote values, trade time and size, bid and ask, bar
' values, symbol identity, then close and bar end.
Imports System.Runtime.InteropServices

''' <summary>
''' Enum with all fields that can be shown on a chart
''' </summary>
<Guid("118B0237-1375-43A3-A9CD-C73551F3C39A")> _
Public Enum enuChartField
    ''' <summary>
    ''' -1 keeps None outside the 0 to 33 range used by real fields.
    ''' </summary>
    enuChartFieldNone = -1
    enuChartFieldOpen = 0
    enuChartFieldHigh = 1
    enuChartFieldLow = 2
    enuChartFieldLast = 3
    enuChartFieldPrevClose = 4
    enuChartFieldVolume = 5
    enuChartFieldOpenInt = 6
    enuChartFieldNet = 7
    enuChartFieldNetPct = 8
    enuChartField52WeekHigh = 9
    enuChartField52WeekLow = 10

    enuChartFieldTradeTime = 11
    enuChartFieldTradeSize = 12

    enuChartFieldBidIndicator = 13
    enuChartFieldBid = 14
    enuChartFieldAsk = 15
    enuChartFieldBidSize = 16
    enuChartFieldAskSize = 17
    enuChartFieldBidExchange = 18
    enuChartFieldAskExchange = 19

    enuChartFieldBarOpen = 20
    enuChartFieldBarHigh = 21
    enuChartFieldBarLow = 22
    enuChartFieldBarClose = 23
    enuChartFieldBarPrevClose = 24
    enuChartFieldBarVolume = 25
    enuChartFieldBarNet = 26
    enuChartFieldBarNetPct = 27

    enuChartFieldSymbol = 28
    enuChartFieldCountry = 29
    enuChartFieldExchange = 30
    enuChartFieldType = 31

    enuChartFieldClose = 32
    enuChartFieldBarEnds = 33

    ''' <summary>
    ''' LastField repeats BarEnds' value of 33, so a loop from 0 to LastField visits all 34 fields.
    ''' </summary>
    enuChartFieldLastField = 33
End Enum
