' Kinds of symbol; from Stock at 1 the values count up by one, so OptionableEquity is 13 and 0
' matches no member.
Imports System.Runtime.InteropServices

<Guid("757A1B5F-4FC7-4E30-9F7F-1AB99DB136A2")> Public Enum enuSymbolType
  enuSymbolTypeInvalid = -1 ' no symbol
  enuSymbolTypeStock = 1
  enuSymbolTypeGroup
  enuSymbolTypeIndex
  enuSymbolTypeStockSpread
  enuSymbolTypeCommodity
  enuSymbolTypeFuture
  enuSymbolTypeFutureSpread
  enuSymbolTypeFund
  enuSymbolTypeComposite
  enuSymbolTypeOption
  enuSymbolTypeForex
  enuSymbolTypeForexBase
  enuSymbolTypeOptionableEquity  ' a group that can have options...
End Enum
