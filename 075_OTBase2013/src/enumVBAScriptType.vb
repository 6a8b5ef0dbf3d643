Option Explicit On



<System.Runtime.InteropServices.Guid("BD631720-DDD4-490E-8864-627F4EF5ECD3")> _
Public Enum enumVBAScriptType

    ' START OF ENUM
    enuInvalid = 0
    enuIndicator
    ''' <summary>
    ''' enuStartEnum and enuEndEnum alias the first and last real types, which gives the range 1 to
    ''' 19.
    ''' </summary>
    enuStartEnum = enuIndicator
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
    ''' <summary>
    ''' Repoint this alias when appending a type after DSSMarketFilterFunc.
    ''' </summary>
    enuEndEnum = enuDSSMarketFilterFunc
    ' END OF ENUM
    enuAny 'MUST be one higher than the enuEndEnum
End Enum
