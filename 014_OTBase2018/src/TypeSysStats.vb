' Holds a system's statistics: a parameter array, several short-named counts and figures, net
' profit, APR, days in market, average per trade, hit and signal rates, and the backtest end date.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("8702082A-3E8C-40E7-A00E-B8D2DE2C9947")> _
Public Structure TypeSysStats
    Public resParm() As Single
    Public nl As Integer
    Public pl As Integer
    Public lpp As Single
    Public ns As Integer
    Public ps As Integer
    Public spp As Single
    Public fNet As Single
    Public fAPR As Single
    Public nDaysInMarket As Integer
    Public fAvgPerTrade As Single
    Public nHitRate As Short
    Public nSigRate As Single
    Public dBTEndDate As Date
End Structure
