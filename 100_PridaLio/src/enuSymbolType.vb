' Classifies a symbol by instrument kind, exposed to COM under a fixed GUID.
Imports System.Runtime.InteropServices

<Guid("D408EF78-8467-44E7-B042-311DCAFA17C3")> Public Enum enuSymbolType
    ''' <summary>
    ''' No member has the value 0, so a zero-initialized field of this type, such as
    ''' tSymbol.nSymbolType, matches no named kind until it is set.
    ''' </summary>
    enuSymbolTypeInvalid = -1 'added 2014.01.15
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
    enuSymbolTypeOptionableEquity = 13 ' New Symbol Type (future Version)
    enuSymbolTypeOptionableEquityV2 = 14 ' Use for fields from OTiQ2
End Enum
