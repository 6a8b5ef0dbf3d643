' Describes one order route through Boolean flags for allowed time-in-force values, order types
' and instrument classes, a default-route flag and a name, with two checks that answer for a
' single order type or time-in-force value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("1164088C-47D1-4A68-B1CC-3C43AB715B81")> _
Public Interface IRoute

#Region " Route Functions "

    ''' <summary>
    ''' Both checks take an enum value, while the properties below are individual Boolean flags.
    ''' </summary>
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

#End Region


#Region "IRoute Accessor functions"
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
#End Region

End Interface
