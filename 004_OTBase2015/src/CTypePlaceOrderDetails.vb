' Bundles the settings for one order as plain public fields with no validation, handed whole to
' IBrokerClient.PlaceOrder and ReplaceOrder; Option Strict Off lets callers assign to these fields
' with implicit narrowing conversions.
Option Strict Off
Option Explicit On


Public Class CTypePlaceOrderDetails
	Public sSymbol As String
	Public nSymbolType As enuSymbolType
    Public nPeriodicity As enuPeriodicity
	Public nCompression As Short
	Public OptionContract As IOption
    Public nOrderAction As IOrder.enuOrderAction
    Public nOrderType As IOrder.enuOrderType
    Public nOrderTIF As IOrder.enuTimeInForce
    Public sOrderRoute As String
	Public fQuantity As Single
	Public dStopPrice As Double
	Public dLimitPrice As Double
	Public dTrailOffset As Double
	Public dLastPrice As Double
	Public bTimeTrigger As Boolean
	Public dTriggerTime As Date
	Public sAccountName As String
	Public bAllOrNone As Boolean
	Public bStopLoss As Boolean
	Public bPctChange As Boolean
	Public bFuturesAutoTrade As Boolean
End Class
