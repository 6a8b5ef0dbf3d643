' Describes one trading route: a Name, a DefaultRoute flag and a set of Boolean Allow switches
' covering order types, times in force, instrument kinds and replace. IsAllowableOrderType and
' IsAllowableTIF each take a single IOrder enum value and answer with a Boolean.
Imports System.Runtime.InteropServices

<Guid("24F69234-E4C0-4526-AB26-12FE1DBEB1C5")> _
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
