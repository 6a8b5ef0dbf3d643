' Describes a named order route through Boolean flags for the time-in-force values, order kinds,
' asset kinds and replacement it allows, with IsAllowableOrderType and IsAllowableTIF answering
' for one value. DefaultRoute here is a Boolean on the route, unlike the String route name in
' IOrderSupport.
Imports System.Runtime.InteropServices
<Guid("A44C82AB-0F81-4EE8-82E1-533F80D3629D")> _
Public Interface IRoute
    Property Name() As String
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
End Interface
