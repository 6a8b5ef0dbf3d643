' Declares an order route's capabilities as Allow flags for order types, time-in-force values and
' instrument classes, plus a name and a default-route flag. IsAllowableOrderType and
' IsAllowableTIF answer for a single enum value.
Imports System.Runtime.InteropServices
<Guid("8DD3BD23-3EE8-4230-93E2-33FC757755F8")> _
Public Interface IRoute

    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean
    Property AllowMarket() As Boolean
    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean
    Property AllowOptions() As Boolean
    Property AllowFutures() As Boolean
    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean
    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean
    Property AllowTimeTriggered() As Boolean
    Property AllowTrailingStop() As Boolean
    Property DefaultRoute() As Boolean
    Property Name() As String
End Interface
