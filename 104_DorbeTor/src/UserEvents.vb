' Declares enumerations for compile targets, run kinds, z-order layers, voting strategies,
' shutdown methods, script types and notification priorities. Each carries a fixed Guid attribute,
' which needs this Imports and gives the type a stable identity when exposed to COM. The enums
' contain no logic, so their numeric values are what other code depends on.
Imports System.Runtime.InteropServices

<Guid("027E79B6-62A2-4741-846E-E50ABADB2520")> _
Public Enum enuVBACompileProject
    ''' <summary>
    ''' Only this member has an explicit value; the rest count up by one, so enuCompileAll is 1 and
    ''' enuCompileThrottle is 28, and inserting a member shifts every later value.
    ''' </summary>
    enuCompileInvalid = 0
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
    enuCompileInternalIndicators
    enuCompileThrottle
End Enum

<Guid("A4896561-28ED-48B8-AFB5-91B38FBFD7A4")> _
Public Enum enumRunType
    ''' <summary>
    ''' The values are separate bits, so enuPartialRun Or enuFullRun gives 3, and a test with And
    ''' can check for either flag.
    ''' </summary>
    enuPartialRun = &H1
    enuFullRun = &H2
End Enum


<Guid("6C109D28-EA9B-4AF1-AF5E-C0D97631E7FA")> _
Public Enum enuZOrder
    enuZOrderBack
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum

<Guid("6CD5B001-A456-49FF-9192-89AC9F080210")> _
Public Enum enuVotingStrategy

    enuVotingStrategyClassicOT
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4

End Enum

<Guid("996DAB5B-CEAC-4A64-9CDD-1473C4DD7E38")> _
Public Enum enumShutdownMethod

    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE

End Enum

<Guid("977024BA-F556-4592-918C-CDDDB2EC6053")> _
Public Enum enumVBAScriptType

    enuInvalid = 0

    ' *** Do not change between these values - Needed for Contains() ***
    enuIndicator = 1
    ''' <summary>
    ''' enuStartEnum and enuEndEnum are aliases equal to 1 and 30, which bound the explicitly
    ''' numbered members.
    ''' </summary>
    enuStartEnum = enuIndicator
    enuSystem = 2
    enuStop = 3
    enuFloatFunc = 4
    enuBoolFunc = 5
    enuTechFormula = 6
    enuColorChartsFunc = 7
    enuNamedFormulas = 8
    enuOmniPilot = 9
    enuFilter = 10
    enuTradePlans = 11
    enuMeasurement = 12
    enuSetupFunc = 13
    enuOptionTarget = 14
    enuTradeScopeFloat = 15
    enuTradeScopeBool = 16
    enuDynamicTrendFunc = 17
    enuDSSSignalRankFunc = 18
    enuDSSMarketFilterFunc = 19
    enuAlertFunc = 20
    enuQuickIndicator = 21
    enuITSFilter = 22
    enuITSRank = 23
    enuITSMarketState = 24
    enuSWMarketState = 25
    enuInternalIndicator = 26
    enuNamedFormulaMarketState = 27
    enuNamedFormulaTradeFiltering = 28
    enuNamedFormulaTradeRanking = 29
    enuThrottle = 30
    enuEndEnum = enuThrottle

    ''' <summary>
    ''' enuAny takes the next value after enuEndEnum, which is 31, so it falls outside the
    ''' start-to-end range.
    ''' </summary>
    enuAny

End Enum


<Guid("069B23B8-A5D6-422F-8465-63DAC249627E")> _
Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium = 1
    ''' <summary>
    ''' enuHighest1 is 3, so a numeric comparison ranks it above enuHighest2.
    ''' </summary>
    enuHighest2 = 2
    enuHighest1 = 3
End Enum
