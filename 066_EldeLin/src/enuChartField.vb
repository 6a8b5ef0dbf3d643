' Numbers the quote and bar fields a chart can show, from 0 to 33, with -1 meaning none.
Imports System.Runtime.InteropServices

<Guid("817695B7-7A11-435B-B29D-A1CCA26D8384")> _
Public Enum enuChartField As Integer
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
    ''' <summary>
    ''' Bar fields 20 to 27 mirror quote fields 0 to 8. They use Close where the quote fields use
    ''' Last, and they have no OpenInt.
    ''' </summary>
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
    ''' Alias for the highest member, BarEnds at 33, so a loop from 0 to this value covers every
    ''' field. It must be moved if fields are added after BarEnds.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldBarEnds
End Enum
