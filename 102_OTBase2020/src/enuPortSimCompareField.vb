' Fields a portfolio simulation can be compared on. Start and End alias None (0) and Strategy (16)
' to bound the range, so adding a last field means moving End.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("3C9D40E8-3C89-4998-BD96-FBE05EF29907")>
Public Enum enuPortSimCompareField
	enuNone = 0
	enuStart=enuNone
	enuLongShort
	enuSymbol
	enuExchange
	enuAdvisor
	enuBTHR
	enuBTAPR
	enuBTNumLongs
	enuBTNumShorts
	enuBTNumTrades
	enuBTNumProfitableLongs
	enuBTNumProfitableShorts
	enuBTNumProfitableTrades
	enuBTNetProfit
	enuBTAvgProfitPerTrade
	enuBTNumDaysInTrade
	enuStrategy
	enuEnd=enuStrategy
	
End Enum
