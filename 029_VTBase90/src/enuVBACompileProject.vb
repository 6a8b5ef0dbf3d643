' Lists the ways a compile of VBA project code can be scoped: everything, all items of one kind,
' or a single kind such as lists, strategies, trade plans or DSS filters.
Option Explicit On


<System.Runtime.InteropServices.Guid("77CB1988-0118-41B5-83F4-9804B8D625C1")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    ''' <summary>
    ''' enuCompileInvalid is pinned at 0 and each later member counts up by one from it, so
    ''' enuCompileAll is 1 and enuCompileDSSMarketFilters is 21.
    ''' </summary>
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    enuCompileGlobal
    enuCompileOuterloop
    enuCompileUserDefined
    enuCompileLists
    enuCompileStrategies
    enuCompileColorCharts
    enuCompileTradePlans
    enuCompileSetups
    enuCompileOptionTargets
    enuCompileTradeScopes
    enuCompileDynamicTrends
    enuCompileDSSSignalRanks
    enuCompileDSSMarketFilters
End Enum
