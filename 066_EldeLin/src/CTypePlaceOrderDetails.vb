''' <summary>
''' Carries the details of one order request: the instrument and chart periodicity, the order
''' action, type, time in force and route, the quantity and prices, an optional time trigger,
''' account and flag settings, and arrays for multi-leg orders. It holds data only and has no
''' behavior of its own.
''' </summary>
Public Class CTypePlaceOrderDetails
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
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

    Public sAccountName As String ', returned by UI only if one master account has multiple subaccounts. This name is ignored when place order is relayed at VT Trade Server end.
    Public bAllOrNone As Boolean
    Public bStopLoss As Boolean
    Public bPctChange As Boolean
    Public bFuturesAutoTrade As Boolean

    Public bMultiLeg As Boolean
    Public nNumLegs As Integer
    Public asMultiLegSymbols() As String
    Public anMutliLegSymbolTypes() As enuSymbolType
    Public anMultiLegOrderActions() As IOrder.enuOrderAction
    Public afMultiLegQuantities() As Single
    Public aoMultiLegOptionContracts() As IOption
    Public adMultiLegLastPrices() As Double
    ''' <summary>
    ''' Created with each instance, so it starts empty rather than Nothing.
    ''' </summary>
    Public colSubAccountAllocation As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Starts as String.Empty rather than Nothing.
    ''' </summary>
    Public sAlgoDefinition As String = String.Empty

End Class
