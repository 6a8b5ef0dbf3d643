' Declares one named route as a set of Boolean permissions covering times in force, order kinds,
' instrument classes and replacement, with IsAllowableOrderType and IsAllowableTIF answering
' against IOrder's enums.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("4F066117-C414-43D5-B575-3734171761C9")>
Public Interface IRoute

    Function IsAllowableOrderType(nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(nTimeInForce As IOrder.enuTimeInForce) As Boolean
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
    ''' <summary>
    ''' A Boolean flag here, whereas IRouteCollection.DefaultRoute returns an IRoute and
    ''' IOrderSupport.DefaultRoute is a String.
    ''' </summary>
    Property DefaultRoute As Boolean
    Property Name As String
End Interface
