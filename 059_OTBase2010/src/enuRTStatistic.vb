' Field codes for a real-time quote, 1 to 22: prices, sizes, bid and ask exchanges and times,
' 52-week range and net change; 0 is not a field.
Imports System.Runtime.InteropServices

<Guid("1E1504D9-1DB0-4F97-A381-B05896C98EFE")> Public Enum enuRTStatistic
  enuRTOpen = 1
  enuRTHigh = 2
  enuRTLow = 3
  enuRTLast = 4
  enuRTPrevClose = 5
  enuRTBid = 6
  enuRTAsk = 7
  enuRTVolume = 8
  enuRTOpenInt = 9
  enuRTTradeSize = 10
  enuRTBidSize = 11
  enuRTAskSize = 12
  enuRTBidExchange = 13
  enuRTAskExchange = 14
  enuRTTradeTime = 15
  enuRT52WeekHigh = 16
  enuRT52WeekLow = 17
  enuRTNet = 18
  enuRTNetPct = 19
  enuRTBidIndicator = 20
  enuRTBidTime = 21
  enuRTAskTime = 22
End Enum
