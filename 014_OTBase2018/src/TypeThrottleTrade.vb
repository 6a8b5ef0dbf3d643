' Describes one trade to throttle: broker, account, symbol, timeframe, throttle ID, quantity,
' price, direction, a choke stop with its update date, funds, margin, plan text, and trade and
' option flags.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("883DBF07-A042-4492-B40C-965F7BB9F1B7")> _
Public Structure TypeThrottleTrade
    Public sBroker As String
    Public sAccount As String
    Public oSymbol As tSymbol
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sThrottleID As String
    Public nQuantity As Integer
    Public dLastPrice As Double
    Public bLong As Boolean
    Public dChokeStop As Double
    Public dChokeUpdate As Date
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean
    Public sTradePlan As String
    Public bOption As Boolean
End Structure
