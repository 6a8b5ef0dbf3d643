Imports System.Runtime.InteropServices

''' <summary>
''' Selects which script projects to compile. 0 marks invalid, values 1 to 8 name grouped "All"
''' selections, and 9 to 22 name one category each.
''' </summary>
<Guid("51BB16B5-0AEB-41C8-8469-EB6B680B7BC3")> Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    enuCompileAllUserDefined = 2
    enuCompileAllUserDefinedGlobal = 3
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5
    enuCompileAllColorCharts = 6
    enuCompileAllTradePlans = 7
    enuCompileAllSetups = 8
    enuCompileGlobal = 9
    enuCompileOuterloop = 10
    enuCompileUserDefined = 11
    enuCompileLists = 12
    enuCompileStrategies = 13
    enuCompileColorCharts = 14
    enuCompileTradePlans = 15
    enuCompileSetups = 16
    enuCompileOptionTargets = 17
    enuCompileTradeScopes = 18
    enuCompileDynamicTrends = 19
    enuCompileDSSSignalRanks = 20
    enuCompileDSSMarketFilters = 21
    enuCompileAlerts = 22
End Enum
