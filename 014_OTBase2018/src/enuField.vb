''' <summary>
''' Quote fields as bit flags, one bit each from bit 0 (Open) to bit 24 (AskTime), so a set of
''' fields fits in one Integer built with Or and tested with And.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("19ED3394-BFCC-4EF4-BD2E-E42DD6D317C9")> _
 Public Enum enuField

    ' Field types known to NSS
    enuFieldOpen = 1 << 0
    enuFieldHigh = 1 << 1
    enuFieldLow = 1 << 2
    enuFieldLast = 1 << 3
    enuFieldPrevClose = 1 << 4
    enuFieldBid = 1 << 5
    enuFieldAsk = 1 << 6
    enuFieldVolume = 1 << 7
    enuFieldOpenInt = 1 << 8
    enuFieldTradeSize = 1 << 9
    enuFieldBidSize = 1 << 10
    enuFieldAskSize = 1 << 11
    enuFieldBidExchange = 1 << 12
    enuFieldAskExchange = 1 << 13
    enuFieldTradeTime = 1 << 14
    enuField52WeekHigh = 1 << 15
    enuField52WeekLow = 1 << 16
    enuFieldNet = 1 << 17
    enuFieldNetPct = 1 << 18
    enuFieldBidIndicator = 1 << 19
    enuFieldSymbolType = 1 << 20
    enuFieldExLast = 1 << 21
    enuFieldClose = 1 << 22
    enuFieldBidTime = 1 << 23
    enuFieldAskTime = 1 << 24
    ''' <summary>
    ''' 2147483647 is Integer.MaxValue, with all 31 non-sign bits set, so it covers every field
    ''' above and any field added below bit 31.
    ''' </summary>
    enuFieldAll = 2147483647
End Enum
