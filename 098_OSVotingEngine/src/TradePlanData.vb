' Two field-only classes hold the state of a trade plan. CTradePlanPosition holds one position's
' symbol, order prices and per-exit result arrays. CTradePlanData holds a plan's current step and
' condition, its data and order objects, its positions keyed by integer in colPositions, and its
' price levels, flags and integer counters. Neither class has methods or constructors, so every
' object, array and list field starts as Nothing until the code using it assigns it. Option Strict
' Off lets that code assign between numeric types without explicit conversions.
Option Strict Off
Option Explicit On

Friend Class CTradePlanPosition
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As EldeLin.enuSymbolType

    Public oSymbolX As EldeLin.CSymbolX
    Public oProfitData As EldeLin.IProfitData
    Public nLegID As Integer
    Public nOrderClass As EldeLin.IOrder.enuOrderClass
    Public fClosableQuantity As Single
    Public fPrevOrderPrice As Single
    Public fLastOrderPrice As Single
    Public fUnderlyerAtEntry As Single

    Public nLastOrderRec As Integer
    ''' <summary>
    ''' These four result arrays are declared without bounds, so they stay Nothing until a ReDim
    ''' sizes them, and nothing here ties their lengths to nNumPlanExits.
    ''' </summary>
    Public afReturnNet() As Single
    Public afReturnGross() As Single
    Public afTimeWidth() As Single
    Public afAmountInvested() As Single
    Public nNumPlanExits As Integer
    Public nExpirationRec As Integer

    Public dEntryPrice As Double
    Public nNumOrders As Integer

End Class

Friend Class CTradePlanData

    Public oBasePlan As EldeLin.ITradePlan
    Public oTradePlan As EldeLin.ITradePlan
    Public oCurrentStep As EldeLin.ITradeStep
    Public oCurrentCondition As EldeLin.ITradeCondition

    Public oDP As EldeLin.CNSDPBase
    Public oOTDP As EldeLin.IOTDP
    Public oStrategyOrder As EldeLin.COrderStrategy

    ''' <summary>
    ''' A SortedList enumerates its positions in ascending key order, and calling Add with a key
    ''' that is already present throws an ArgumentException.
    ''' </summary>
    Public colPositions As SortedList(Of Integer, CTradePlanPosition)
    Public colOptionData As SortedList(Of Integer, EldeLin.IOptionContract)
    Public tCommissions As EldeLin.TypeTradeCommissions
    Public aoPositions() As EldeLin.CPositionInfo
    Public bAnyOpenPosition As Boolean

    Public bCancelledEntry As Boolean
    Public bExpired As Boolean
    Public bLossStop As Boolean
    Public bPositionStop As Boolean
    Public bDirection As Boolean

    Public dCurrentVirtualLevel As Double
    Public dCurrentOrderLevel As Double
    Public dStopPrice As Double
    Public dLimitPrice As Double
    Public dMarketStopPrice As Double
    ''' <summary>
    ''' These score arrays stay Nothing until sized, and each Short element is limited to the range
    ''' -32768 to 32767.
    ''' </summary>
    Public anShortScore() As Short
    Public anLongScore() As Short
    Public nPrevStep As Integer
    Public nUnderlyerLegID As Integer
    Public nSigRec As Integer
    Public nVirtualExecutedRec As Integer
    Public nVirtualExitCode As Integer
    Public nOrderExecutedRec As Integer
    Public nTimeoutRec As Integer
    Public nNextStep As Integer
    Public nStartRec As Integer
    Public nEndRec As Integer
    Public nRec As Integer
    Public nPlotEndRec As Integer
    Public nNumBarsPerYear As Integer
    Public nNumPlanOrders As Integer
    Public nFinalExitRec As Integer
    Public nFinalExitCode As Integer
    Public fEntryValue As Single

    Public sCondition As String
    Public sUniqueID As String
    Public sStrategyName As String
    ''' <summary>
    ''' This field is separate from the same-named field on each CTradePlanPosition, so assigning
    ''' one leaves the other unchanged.
    ''' </summary>
    Public fUnderlyerAtEntry As Single

End Class
