Imports System.Runtime.InteropServices

<Guid("0AEEBB38-BDA6-4830-A6B5-9B7C7C05D365")> Public Enum enuPortSimCompareField
  ''' <summary>
  ''' enuNone shares 0 with enuStart, so 0 reads as both none and the start of the range.
  ''' </summary>
  enuNone = 0
' it should be noted that these properties must line up with Benchmark->V_Portfolios
  enuStart = 0
  enuLongShort = 1
  enuSymbol = 2
  enuExchange = 3
  enuAdvisor = 4
  enuBTHR = 5
  enuBTAPR = 6
  enuBTNumLongs = 7
  enuBTNumShorts = 8
  enuBTNumTrades = 9
  enuBTNumProfitableLongs = 10
  enuBTNumProfitableShorts = 11
  enuBTNumProfitableTrades = 12
  enuBTNetProfit = 13
  enuBTAvgProfitPerTrade = 14
  enuBTNumDaysInTrade = 15
  enuStrategy = 16
  ''' <summary>
  ''' enuEnd aliases enuStrategy (16); a field added after it must move enuEnd.
  ''' </summary>
  enuEnd = enuStrategy
End Enum
