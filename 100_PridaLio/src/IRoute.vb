Imports System.Runtime.InteropServices

''' <summary>
''' Capability flags for one route. IsAllowableOrderType and IsAllowableTIF give single-call checks,
''' so callers need not test individual Allow properties. The DefaultRoute flag marks a route as the
''' collection's default.
''' </summary>
<Guid("FE9F85E5-F5F1-4D99-B63B-5F6586B895E2")> _
    Public Interface IRoute

    ' Checks whether a specified OrderType is allowed by the route
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ' Checks whether a specified Time-In-Force is allowed by the route
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    ' Gets/Sets whether a Day order type is allowed by the Route
    Property AllowDay() As Boolean

    ' Gets/Sets whether a Day Plus order type is allowed by the Route
    Property AllowDayPlus() As Boolean

    ' Gets/Sets whether a Good 'Til Canceled order type is allowed by the Route
    Property AllowGTC() As Boolean

    ' Gets/Sets whether a Immediate or Cancel order type is allowed by the Route
    Property AllowIOC() As Boolean

    ' Gets/Sets whether a Market order cancellations are allowed by the Route
    Property AllowMarket() As Boolean

    ' Gets/Sets whether a Market-on-Close order type is allowed by the Route
    Property AllowMOC() As Boolean

    ' Gets/Sets whether a Market-on-Open order type is allowed by the Route
    Property AllowMOO() As Boolean

    ' Gets/Sets whether an option order is allowed by the Route
    Property AllowOptions() As Boolean

    ' Gets/Sets whether a futures order is allowed by the Route
    Property AllowFutures() As Boolean

    ' Gets/Sets whether a Pref. order type is allowed by the Route
    Property AllowPref() As Boolean

    ' Gets/Sets whether a replacement's modes are allowed by the Route
    Property AllowReplace() As Boolean

    ' Gets/Sets whether a stop order is allowed by the Route
    Property AllowStop() As Boolean

    ' Gets/Sets whether a stop limit order is allowed by the Route
    Property AllowStopLimit() As Boolean

    ' Gets/Sets whether a time triggered order is allowed by the Route
    Property AllowTimeTriggered() As Boolean

    ' Gets/Sets whether a trailing stop order is allowed by the Route
    Property AllowTrailingStop() As Boolean

    ' Gets/Sets whether the Route is default in the route collection
    Property DefaultRoute() As Boolean

    ' Gets/Sets the name of the route
    Property Name() As String

End Interface
