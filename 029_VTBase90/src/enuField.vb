''' <summary>
''' Quote fields as single-bit flags from 1 through 2^24, so a set of fields is one value built with
''' Or and tested with And. Unlike enuChartField, these members are masks, not indexes.
''' </summary>
<System.Runtime.InteropServices.Guid("74E92C17-5607-4224-BB79-59EB84D31631")> _
Public Enum enuField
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
    ''' &amp;H7FFFFFFF sets every bit except the sign bit, so it covers all 25 named fields and any
    ''' field added later below bit 31.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF

End Enum
