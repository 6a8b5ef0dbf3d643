''' <summary>
''' Numbers the quote and bar fields of a chart as consecutive indexes 0 through 33, with -1 for no
''' field. Unlike enuField, these are plain ordinals rather than bit flags, so two fields cannot be
''' combined into one value.
''' </summary>
<System.Runtime.InteropServices.Guid("D1C64980-3F1B-4774-8B46-01B4ABCBCE70")> _
Public Enum enuChartField
    ''' <summary>
    ''' -1 lies outside the 0-based range, so an unset field never collides with Open at 0.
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
    ''' Shares the value 33 with enuChartFieldBarEnds, the highest member, so it marks the top of
    ''' the 0 to 33 range; a member added above 33 leaves this bound stale unless it is raised too.
    ''' </summary>
    enuChartFieldLastField = 33
End Enum
