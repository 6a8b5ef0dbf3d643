Imports System.Runtime.InteropServices

<Guid("30F7E76C-392B-49B0-9A36-D6BCAAC2DBF5")> _
Public Structure TypeSysStats
    Public resParm() As Single     ' the other are normal values, zero if no trades exist
    Public nl As Integer
    Public pl As Integer          ' percentage, so that %56 = 56.0, not 0.56
    'these three percentages
    'got to be normalized for
    'average community traders stuff
    Public lpp As Single
    Public ns As Integer
    Public ps As Integer          ' percentage, so that %56 = 56.0
    Public spp As Single
    Public fNet As Single
    Public fAPR As Single
    Public nDaysInMarket As Integer
    Public fAvgPerTrade As Single
    ''' <summary>
    ''' A Short holds whole numbers only, so a rate like 56.7 can't be kept.
    ''' </summary>
    Public nHitRate As Short
    ''' <summary>
    ''' Single despite its prefix, so it can hold fractions.
    ''' </summary>
    Public nSigRate As Single
    Public dBTEndDate As Date
End Structure
