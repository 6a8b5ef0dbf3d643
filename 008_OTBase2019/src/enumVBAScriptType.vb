Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The various VBA functions and their corresponding types
''' </summary>
''' <remarks>There are several specialized categories of functions that are more specific than enuIndicator.  
''' These are the types that develop an indication that a trade set up has occured.</remarks>
<Guid("25FD986D-BEA0-48b4-AF6D-D4EC19FC6709")> _
Public Enum enumVBAScriptType
    enuInvalid = 0
    enuIndicator = 1
    ''' <summary>
    ''' Aliases enuIndicator (1) without taking a value, so enuSystem is 2.
    ''' </summary>
    enuStartEnum = enumVBAScriptType.enuIndicator
    enuSystem
    enuStop
    enuFloatFunc
    enuBoolFunc
    enuTechFormula
    enuColorChartsFunc
    ''' <summary>Function returns an array of numerical values</summary>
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
    ''' <summary>
    ''' Must alias the last real member; a type added below enuSWMarketState would fall outside the
    ''' range and share enuAny's value.
    ''' </summary>
    enuEndEnum = enumVBAScriptType.enuSWMarketState
    enuAny = enumVBAScriptType.enuEndEnum + 1
End Enum
