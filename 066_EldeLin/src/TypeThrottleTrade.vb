' One trade request. It holds broker, account, symbol, period, an ID, quantity, price and
' direction, a stop with its update time, funding and margin figures, and trade, plan and option
' fields.
Imports System.Runtime.InteropServices

<Guid("E1514DF4-D74F-4fe6-9436-E1D538D548F8")> _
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
