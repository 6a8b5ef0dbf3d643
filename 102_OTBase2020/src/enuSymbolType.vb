' Kinds of symbol with fixed codes: -1 invalid, 0 not set, and 1 to 14 for stocks, groups,
' indexes, spreads, commodities, futures, funds, composites, options, forex and optionable equity.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("B20D6C78-72D9-4CE4-ADBF-A82347886014")>
Public Enum enuSymbolType
	enuSymbolTypeInvalid = -1
	enuSymbolTypeNotSet = 0
	enuSymbolTypeStock = 1
	enuSymbolTypeGroup = 2
	enuSymbolTypeIndex = 3
	enuSymbolTypeStockSpread = 4
	enuSymbolTypeCommodity = 5
	enuSymbolTypeFuture = 6
	enuSymbolTypeFutureSpread = 7
	enuSymbolTypeFund = 8
	enuSymbolTypeComposite = 9
	enuSymbolTypeOption = 10
	enuSymbolTypeForex = 11
	enuSymbolTypeForexBase = 12
	enuSymbolTypeOptionableEquity = 13
	enuSymbolTypeOptionableEquityV2 = 14
End Enum
