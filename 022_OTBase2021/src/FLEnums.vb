' Declares a COM-visible column classification and a set of single-bit field flags that combine
' into one mask.
Imports System.Runtime.InteropServices

<GuidAttribute("C7C7A537-3BC4-4657-BB7D-34540C8E3B76")>
Public Enum enuFLColumnClass
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
    enuColumnClassOmniVest = 6
End Enum


<GuidAttribute("2344F162-C222-4E94-9B7D-B3DEFCD9AE80")>
Public Enum enuField
    ''' <summary>
    ''' Each member is one bit, 2 ^ n, so fields combine with Or, e.g. Open Or Last = 1 Or 8 = 9;
    ''' the Double result of ^ is converted to the Integer constant.
    ''' </summary>
    enuFieldOpen = 2 ^ 0
    enuFieldHigh = 2 ^ 1
    enuFieldLow = 2 ^ 2
    enuFieldLast = 2 ^ 3
    enuFieldPrevClose = 2 ^ 4
    enuFieldBid = 2 ^ 5
    enuFieldAsk = 2 ^ 6
    enuFieldVolume = 2 ^ 7
    enuFieldOpenInt = 2 ^ 8
    enuFieldTradeSize = 2 ^ 9
    enuFieldBidSize = 2 ^ 10
    enuFieldAskSize = 2 ^ 11
    enuFieldBidExchange = 2 ^ 12
    enuFieldAskExchange = 2 ^ 13
    enuFieldTradeTime = 2 ^ 14  'enuFieldTime is reserved by VBA atom definition
    enuField52WeekHigh = 2 ^ 15
    enuField52WeekLow = 2 ^ 16
    enuFieldNet = 2 ^ 17
    enuFieldNetPct = 2 ^ 18
    enuFieldBidIndicator = 2 ^ 19
    enuFieldSymbolType = 2 ^ 20
    enuFieldExLast = 2 ^ 21
    enuFieldClose = 2 ^ 22
    enuFieldBidTime = 2 ^ 23
    enuFieldAskTime = 2 ^ 24
    ''' <summary>
    ''' 2 ^ 31 - 1 = 2147483647 sets bits 0 to 30, covering every field above and any added up to
    ''' bit 30.
    ''' </summary>
    enuFieldAll = 2 ^ 31 - 1
End Enum
