' Lists the project groups the VBA compiler can be asked to build, from all projects down to
' single script categories; members carry implicit values counted from zero.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Specify what kind of project to run the VBA compiler.
''' </summary>
<Guid("1E3Ca952-8993-4e3a-8074-d1f7fc4d4225")> _
Public enum enuVBACompileProject
    ''' <summary>
    ''' Value 0, which is also the default of an uninitialized variable of this type.
    ''' </summary>
    enuCompileInvalid
    ''' <summary>
    ''' Later members are numbered by position, so this is 1 and enuCompileWizard is 26; inserting
    ''' or reordering a member shifts every later value.
    ''' </summary>
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    enuCompileAllITS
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
    enuCompileAlerts
    enuCompileQuickIndicators
    enuCompileITS
    enuCompileWizard
End Enum
