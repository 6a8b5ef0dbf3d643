Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("3AD6B622-6C0E-492C-95D5-DD12E9D98B6E")> Public Structure TypeSysStats
    Dim resParm() As Single 'err
    Dim nl As Integer 'actual Number of Long Trades
    Dim pl As Integer 'Profitable Long Trades
    Dim lpp As Single 'Long Profitability percentage
    Dim ns As Integer 'actual Number of Short Trades
    Dim ps As Integer 'Profitable Short Trades
    Dim spp As Single 'Short Profitability percentage
    Dim fNet As Single
    Dim fAPR As Single             'aproximate simple anualized return
    Dim nDaysInMarket As Integer
    Dim fAvgPerTrade As Single       'average per trade
    ''' <summary>
    ''' This is a Short, unlike the Single rates lpp and spp, so it holds only whole percentages.
    ''' </summary>
    Dim nHitRate As Short    'percentage hit rate
    Dim nSigRate As Single
    Dim dBTEndDate As Date
End Structure
