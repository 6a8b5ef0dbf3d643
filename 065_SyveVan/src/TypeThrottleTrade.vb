Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("D2F45981-DFC1-48fa-BBD3-D6D0F2E4F5A2")>
Public Structure TypeThrottleTrade

    ''' <summary>
    ''' In a new instance the String fields are Nothing, not empty strings.
    ''' </summary>
    Dim sBroker As String       'broker
    Dim sAccount As String      'account
    Dim oSymbol As tSymbol
    Dim nPeriodicity As enuPeriodicity
    ''' <summary>
    ''' This is Int16, so the compression must stay within -32768 to 32767.
    ''' </summary>
    Dim nCompression As System.Int16
    Dim sThrottleID As String

    Dim nQuantity As Integer      '* contracts
    Dim dLastPrice As Double      'last price
    Dim bLong As Boolean 'true / false
    Dim dChokeStop As Double
    ''' <summary>
    ''' Until it is set, this holds Date.MinValue.
    ''' </summary>
    Dim dChokeUpdate As Date

    Dim dFundsNeeded As Double      '* margin required
    Dim dMargin As Double           '* issued/revoked by account IM
    Dim bTrade As Boolean           '* true = issued by account IM
End Structure
