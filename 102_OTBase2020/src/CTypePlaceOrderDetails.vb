Option Strict Off
Option Explicit On 

''This class is used to pass high level order information to the broker layer.  The Broker will handle creating
'' the actual order objects specific to the Broker at its level and submitting them.  This design is done so we
'' are not tightly coupled to the order representation of the Broker.
Public Class CTypePlaceOrderDetails

    ''' <summary>
    ''' A class, not a structure, so a broker receiving it gets the caller's instance, and any field
    ''' it changes is seen by the caller.
    ''' </summary>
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
    Public fQuantity As Single '' In the case of options need to be rounded to nearest contract
    Public dStopPrice As Double
    Public dLimitPrice As Double
    Public dTrailOffset As Double ''This value should be set to 0 for No Trail.
    Public dLastPrice As Double
    Public bTimeTrigger As Boolean
    Public dTriggerTime As Date
    Public sAccountName As String
    Public bAllOrNone As Boolean
    Public bStopLoss As Boolean
    Public bPctChange As Boolean
    Public bFuturesAutoTrade As Boolean
    Public bMultiLeg As Boolean ''Tells the broker that a multi-leg order is being placed
    Public nNumLegs As Integer ''Number of legs that make up the multi-leg trade
    ''' <summary>
    ''' The multi-leg arrays are read per leg. Each should hold nNumLegs entries in the same leg
    ''' order, or one leg's action or quantity lands on another symbol.
    ''' </summary>
    Public asMultiLegSymbols() As String ''All of the symbols needed for the multi-leg trade
    Public anMutliLegSymbolTypes() As enuSymbolType ''All of the symbol types needed for the multi-leg trade
    Public anMultiLegOrderActions() As IOrder.enuOrderAction ''All of the order actions for the multi-leg trade
    Public afMultiLegQuantities() As Single ''All quantities for the multi-leg trade
    Public aoMultiLegOptionContracts() As IOption ''All options needed for the multi-leg trade
    Public adMultiLegLastPrices() As Double ''The LastPrice of each symbol needed for the multi-leg trade

    ''AccountName, Balloted Quantity
    ''This is needed to allocate the position across the different subaccounts
    Public colSubAccountAllocation As System.Collections.Generic.Dictionary(Of String, Integer)

    ''This is added to hold the concept of a simple indicator crossover algo.
    Public sAlgoDefinition As String

End Class
