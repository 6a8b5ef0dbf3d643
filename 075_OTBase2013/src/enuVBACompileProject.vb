''' <summary>
''' Compile targets numbered from 0 upward in declaration order, Invalid being 0; the All members
''' come before the single-group members, and inserting a member shifts every later value.
''' </summary>
<System.Runtime.InteropServices.Guid("DD111449-614D-4A25-B4CF-E40B53E0CEF1")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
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
