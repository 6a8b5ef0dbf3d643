' Performance statistics for a system run: result parameters, counts and rates, net profit, APR,
' days in market, average per trade, and the backtest end date.
Imports System.Runtime.InteropServices

<Guid("22ED2B1B-D7E3-4C7B-8AAC-995683B656A7")> _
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
