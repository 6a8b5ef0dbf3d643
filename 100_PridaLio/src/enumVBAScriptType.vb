Imports System.Runtime.InteropServices
<Guid("502CB9E1-D641-4237-ACDB-13DA6BD17ACB")> Public Enum enumVBAScriptType
    ' Do not change order or change enu strings if these are saved with scripts or automatic cloning will have trouble.
    enuInvalid = 0
    enuIndicator
    ''' <summary>
    ''' Same value as enuIndicator, which is 1 implicitly.
    ''' </summary>
    enuStartEnum = 1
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
    ''' <summary>
    ''' Equals enuAlertFunc (20); a type added after it must raise this. enuAny is 21.
    ''' </summary>
    enuEndEnum = 20
    enuAny ' Used for instance to create something like a user-friendly switch from the various user defined types.
End Enum
