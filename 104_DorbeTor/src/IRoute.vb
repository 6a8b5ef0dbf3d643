' Describes one order route as a name plus read-write permission flags, with two checks that test
' an order type or time-in-force against the route. Both checks take enums nested in IOrder, so
' route rules are expressed in that type's terms.
Imports System.Runtime.InteropServices

<Guid("E6149E9C-12E0-404D-9DD3-3DBD94C9D339")> _
Public Interface IRoute
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay As Boolean
    Property AllowDayPlus As Boolean
    Property AllowGTC As Boolean
    Property AllowIOC As Boolean
    Property AllowMarket As Boolean
    Property AllowMOC As Boolean
    Property AllowMOO As Boolean
    Property AllowOptions As Boolean
    Property AllowFutures As Boolean
    Property AllowPref As Boolean
    Property AllowReplace As Boolean
    Property AllowStop As Boolean
    Property AllowStopLimit As Boolean
    Property AllowTimeTriggered As Boolean
    Property AllowTrailingStop As Boolean
    Property DefaultRoute As Boolean
    Property Name As String
End Interface
