' Lists the kinds of script the program distinguishes as one integer enum, with sentinel members
' bounding the real kinds so ranges can be looped over or checked; the Guid attribute fixes its
' COM identity.
Option Explicit On

<System.Runtime.InteropServices.Guid("502EC1F1-E6AA-4338-92A5-97FDC35E7673")>
Public Enum enumVBAScriptType
    enuInvalid
    enuStartEnum
    ''' <summary>
    ''' enuStartEnum and enuIndicator share value 1, so the first real kind sits just after
    ''' enuInvalid (0).
    ''' </summary>
    enuIndicator = enuStartEnum
    enuSystem
    enuStop
    enuFloatFunc
    enuBoolFunc
    enuTechFormula
    enuColorChartsFunc
    enuNamedFormulas
    enuOmniPilot
    enuFilter
    enuTradePlans
    enuMeasurement
    enuSetupFunc
    enuOptionTarget
    enuTradeScopeFloat
    enuTradeScopeBool
    enuDynamicTrendFunc
    enuDSSSignalRankFunc
    enuDSSMarketFilterFunc
    enuAlertFunc
    enuQuickIndicator
    enuITSFilter
    enuITSRank
    enuITSMarketState
    enuSWMarketState
    enuInternalIndicator
    enuNamedFormulaMarketState
    enuNamedFormulaTradeFiltering
    enuNamedFormulaTradeRanking
    enuThrottle
    ''' <summary>
    ''' enuEndEnum equals enuThrottle (30), so a loop from enuStartEnum to enuEndEnum covers all
    ''' thirty real kinds, and new kinds belong before this line.
    ''' </summary>
    enuEndEnum = enuThrottle
    ''' <summary>
    ''' enuAny takes 31, which lies outside the real range.
    ''' </summary>
    enuAny
End Enum
