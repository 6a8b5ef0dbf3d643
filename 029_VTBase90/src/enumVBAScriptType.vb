' Numbers the kinds of VBA script, with markers bounding the real range and an extra member past
' the end.
Option Explicit On


<System.Runtime.InteropServices.Guid("E73CC374-A652-4C3F-9D17-AE6AB8F55B52")> _
Public Enum enumVBAScriptType
    enuInvalid = 0
    enuStartEnum = 1
    ''' <summary>
    ''' enuStartEnum and enuIndicator share 1, so counting on gives enuDSSMarketFilterFunc 19,
    ''' enuEndEnum also 19 and enuAny 20.
    ''' </summary>
    enuIndicator = 1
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
    enuEndEnum = enuDSSMarketFilterFunc
    enuAny
End Enum
