Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("0595EFB9-E1A7-4D4A-AC7B-27979815702F")>
Public Structure TypeSysStats

    ''' <summary>
    ''' Arrays are reference types. resParm is Nothing until it is sized, and a copy of this
    ''' structure shares the same array elements.
    ''' </summary>
    Public resParm() As Single

    ''' <summary>
    ''' The trade counts are Int16 and cannot exceed 32767.
    ''' </summary>
    Public nl As System.Int16 'number of long trades
    Public pl As System.Int16 'number of profitable long trades
    Public lpp As Single 'percentage of profitable long trades
    Public ns As System.Int16 'number of short trades
    Public ps As System.Int16 'number of profitable short trades
    Public spp As Single 'percentage of profitable short trades
    Public fNet As Single 'net profit
    Public fAPR As Single 'average percent return
    Public nDaysInMarket As System.Int16 'number of days in market
    Public fAvgPerTrade As Single 'average profit per trade
    Public nHitRate As System.Int16 'hit rate
    Public nSigRate As Single 'number of signals per day in market
    Public dBTEndDate As Date 'this is used only in IPA, It holds the end date of the currently plotted backtest
End Structure
