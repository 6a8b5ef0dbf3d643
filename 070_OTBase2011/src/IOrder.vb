'	Represents the data for an order.
<System.Runtime.InteropServices.Guid("0752D84C-B70D-4DD2-A178-D33E5AD101C3")> _
Public Interface IOrder
   Inherits IComparable

   ''' <summary>
   ''' Clone the order.
   ''' </summary>
   ''' <returns>The new order.</returns>
   ''' <remarks>
   ''' This makes a copy of the order.  The object returned will be a IOrder object if not Option or a IOption object if it is.
   ''' Note that it shares the same <see cref="Symbol"/>, meaning changing its <see cref="Symbol"/> will change both.
   ''' </remarks>
   Function Clone() As IOrder

   ''' <summary>
   ''' Copy the properties of this class to another order.
   ''' </summary>
   ''' <remarks>
   ''' This will include the <see cref="Symbol"/> property, meaning they share the same symbol.  Changing one <see cref="Symbol"/> will
   ''' also change the other <see cref="Symbol"/>.
   ''' </remarks>
   ''' <param name="oOrderSource">The order to copy from.</param>
   Sub CopyProperties(ByVal oOrderSource As IOrder)

   ''' <summary>
   ''' Serialize to binary object.
   ''' </summary>
   ''' <param name="oWriter">The binary output.</param>
   ''' <remarks>
   ''' </remarks>
   Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

   ''' <summary>
   ''' Set from binary object.
   ''' </summary>
   ''' <param name="oReader">The Binary input.</param>
   ''' <remarks>
   ''' </remarks>
   Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

   ''' <summary>
   ''' Get or set the name of the account the order is associated with.
   ''' </summary>
   Property AccountName() As String

   ''' <summary>
   ''' Get or set the instrument symbol.
   ''' </summary>
   Property Symbol() As String

   ''' <summary>
   ''' Get or set the instrument country.
   ''' </summary>
   Property Country() As String

   ''' <summary>
   ''' Get or set the instrument exchange.
   ''' </summary>
   Property Exchange() As String

   ''' <summary>
   ''' Get or set the of instrument the order is for.
   ''' </summary>
   Property SymbolType() As enuSymbolType

   ''' <summary>
   ''' Get or set the symbol of the underlying (or that which is levered, e.g. futures or spot).
   ''' </summary>
   Property UnderlyerSymbol() As String

   ''' <summary>
   ''' Get or set the underlyer instrument country.
   ''' </summary>
   Property UnderlyerCountry() As String

   ''' <summary>
   ''' Get or set the underlyer instrument exchange.
   ''' </summary>
   Property UnderlyerExchange() As String

   ''' <summary>
   ''' Get or set the underlyer instrument type.
   ''' </summary>
   Property UnderlyerSymbolType() As enuSymbolType

   ''' <summary>
   ''' Get or set the option contract.
   ''' </summary>
   Property OptionContract() As IOption

   ''' <summary>
   ''' Get or set the periodicity of the data.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   Property Periodicity() As enuPeriodicity

   ''' <summary>
   ''' Get or set the compression.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   Property Compression() As Short

   ''' <summary>
   ''' Get or set the factor to multiply the price by to get the dollar value of a contract.
   ''' </summary>
   Property PriceFactor() As Double

   ''' <summary>
   ''' Get or set the margin in dollars.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' It is assumed the margin is large enough to cover any loss on the trade.
   ''' It is also assumed it includes transaction costs.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property Margin() As Double

   ''' <summary>
   ''' Get or set whether order was acknowledged.
   ''' </summary>
   ''' <remarks>Is false until the broker sends notiifcation that they got it.</remarks>
   Property Acknowledged() As Boolean

   ''' <summary>
   ''' Get or set whether order was submitted.
   ''' </summary>
   ''' <remarks>
   ''' If submitted is false and acknowleged is true, this indicates an error submitting the order.  
   ''' </remarks>
   Property Submitted() As Boolean

   ''' <summary>
   ''' Get or set the bar date for which the order is submitted.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' The date can be different from the execution date if the order is submitted the next bar together with an AON (all or none).
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property BarSubmittedDate() As Date

   ''' <summary>
   ''' Get or set the bar date for which the order was executed
   ''' </summary>
   ''' <remarks>
   ''' This can be different from the execution date if the order was executed on partials over several days along with AON.
   ''' Use <see cref="ExecutionDate"/> to determine the date of the last execution.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property BarExecutedDate() As Date

   ''' <summary>
   ''' Order Class
   ''' </summary>
   ''' <remarks>
   ''' defined in order execution database, enuOrderClass table, as option class
   ''' </remarks>
   <System.Runtime.InteropServices.Guid("9C86B567-FDFA-45DF-86C5-0B1774CC06FD")> _
   Enum enuOrderClass
      ''' <summary>
      ''' Values come from position, not from explicit assignments, and the trailing numbers only
      ''' record them. The remarks tie this enum to the order execution database table, so inserting
      ''' or reordering members shifts every later value away from the stored rows. Add new classes
      ''' at the end. A field that is never assigned reads as 0, which is enuStockFuture.
      ''' </summary>
      enuStockFuture '0 (only if symbol is our internal symbol)
      enuCall '1
      enuPut '2
      enuSpread '3 (only if symbol is our internal spread symbol)
      enuSpreadA '4 (from Genesis order)
      enuSpreadB '5 (from Genesis order)
   End Enum

   ''' <summary>
   ''' Get or set the class.  
   ''' </summary>
   Property OrderClass() As enuOrderClass

   ''' <summary>
   ''' Order Action
   ''' </summary>
   ''' <remarks>
   ''' Defined in order execution database, table enuOrderAction
   ''' </remarks>
   <System.Runtime.InteropServices.Guid("4B6221AE-0BD0-4102-A2B5-4EE7A5FBA6CB")> _
   Enum enuOrderAction
      ''' <summary>
      ''' As with enuOrderClass, the trailing numbers are the implicit positional values matched to
      ''' the enuOrderAction table. Because enuNoAction is 0, an order whose action was never set
      ''' carries no action rather than a buy.
      ''' </summary>
      enuNoAction ' 0
      enuBuy '1
      enuSell '2
      enuSellShort '3
      enuCover '4
   End Enum

   ''' <summary>
   ''' Get or set the action.  
   ''' </summary>
   Property OrderAction() As enuOrderAction

   ''' <summary>
   ''' Get or set the execution date.
   ''' </summary>
   ''' <remarks>
   ''' If the order is tied to a bar, then this is the bar date on which the order was executed.
   ''' If the order is order-at-time, then this the clock time at which the order was executed.
   ''' If the order is NOW, then this is the current market time at which the order was executed, which may be extended hours if applicable.
   ''' <para>The execution date can be the same as the submit date if the order contains a time trigger, such as an order-at-time.</para>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property ExecutionDate() As Date

   ''' <summary>
   ''' Get or set the execution price.
   ''' </summary>
   Property ExecutionPrice() As Double

    ''' <summary>
    ''' Order Event
    ''' </summary>
    ''' <remarks>
    ''' defined in order execution database, table enuOrderEvent
    ''' </remarks>
    <System.Runtime.InteropServices.Guid("1847D45A-D314-4094-87FA-8991C913BCBE")> _
    Enum enuOrderEvent
        ''' <summary>
        ''' Positional values run from 0 to 13 and match the enuOrderEvent table, so new events go
        ''' after enuOrderStopped. enuOrderPriceUpdate is 8, but the OrderEvent remarks do not treat
        ''' it as a state change, so counting transitions must skip it.
        ''' </summary>
        enuOrderNotSubmitted '0
        enuOrderAcknowleged '1
        enuOrderLive '2
        enuOrderExecuted '3
        enuOrderCanceled  '4
        enuOrderRejected  '5
        enuOrderEnter  '6
        enuOrderRemoved  '7
        enuOrderPriceUpdate  '8
        enuOrderCancelRejected  '9
        enuOrderReplacePlaced  '10
        enuOrderReplaceRejected  '11
        enuOrderExecuting '12
        enuOrderStopped '13

    End Enum

   ''' <summary>
   ''' Get or set the current order event.
   ''' </summary>
   ''' <value>The order event</value>
   ''' <remarks>
   ''' This is set to the <see cref="enuOrderEvent.enuOrderAcknowleged"/> state when it is acknowlege and then can go to the <see cref="enuOrderEvent.enuOrderLive"/>,
   ''' <see cref="enuOrderEvent.enuOrderExecuted"/>, <see cref="enuOrderEvent.enuOrderCanceled"/>, <see cref="enuOrderEvent.enuOrderCanceled"/> or <see cref="enuOrderEvent.enuOrderRejected"/> state.  If
   ''' the state changes, the <see cref="enuOrderEvent.enuOrderPriceUpdate"/> state is not regarded as a state change.
   ''' </remarks>
   Property OrderEvent() As enuOrderEvent

   ''' <summary>
   ''' Get or set the clock time.
   ''' </summary>
   ''' <value></value>
   ''' <returns>Date that includes the clock time</returns>
   ''' <remarks>
   ''' This holds the date and time at which the order was placed.  If the order is set to place the order at a certain bar, then 
   ''' this is the clock date and time at which the order was placed, which can be later than the submitted date if submitted on a partial.
   ''' For orders to be placed immediately, or at a specified order time, this is the date and time at which the order was placed, or 
   ''' will be placed.
   ''' </remarks>
   Property OrderDate() As Date

   ''' <summary>
   ''' Get or set order number.
   ''' </summary>
   ''' <remarks>
   ''' Unique number assigned by Omnitrader to the order.
   ''' </remarks>
   Property OrderNumber() As String

    ''' <summary>
    ''' Order Type
    ''' </summary>
    ''' <remarks>
    ''' Defined in order execution database, enuOrderType table
    ''' </remarks>
    <System.Runtime.InteropServices.Guid("DACEA523-4157-44EB-B9C5-6FD44744B6A9")> _
    Enum enuOrderType
        ''' <summary>
        ''' These members carry no number comments, but their values are still positional:
        ''' enuNoOrder 0, enuAON 1, enuNOW 17, enuTTOOrder 31, enuLimitStop 32, enuBarOpen 33. The
        ''' remarks tie them to the enuOrderType table, and IOrderSupport and position transactions
        ''' use this same type. Appending at the end is the only change that keeps existing values
        ''' in step.
        ''' </summary>
        enuNoOrder
        enuAON
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose
        enuLimitOpen
        enuLimitTrail
        enuLimitTTO
        enuMarket
        enuMarketClose
        enuMarketOpen
        enuMarketTrail
        enuMarketTTO
        enuNormal
        enuNOW    'represents a 'order now' (NOW).
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder        'represents a 'time-to-order' (TTO).
        enuLimitStop  'represents a limit-stop order (LMS).
        enuBarOpen  'represents a order at the start of the bar
    End Enum

   ''' <summary>
   ''' Get or set the order type.
   ''' </summary>
   Property OrderType() As enuOrderType

   ''' <summary>
   ''' Get or set the last execution price.
   ''' </summary>
   Property LastPrice() As Double

   ''' <summary>
   ''' Get or set the commission.
   ''' </summary>
   Property Commission() As Double

   ''' <summary>
   ''' Get or set the trailing stop offset
   ''' </summary>
   Property TrailOffset() As Double

   ''' <summary>
   ''' Get or set original quantity.
   ''' </summary>
   ''' <remarks>
   ''' This is also the order size, so this should not be changed when a partial fill occurs.
   ''' </remarks>
   Property Quantity() As Single

   ''' <summary>
   ''' Get or set the quantity filled in the last fill.
   ''' </summary>
   ''' <remarks>
   ''' If multiple partial fills will be reported on the same bar in tie sequence, this gives you what was filled in the last fill report.
   ''' <seealso cref="Quantity"/>
   ''' <seealso cref="QuantityFilled"/>
   ''' <seealso cref="QuantityRemaining"/>
   ''' </remarks>
   Property QuantityFilledLast() As Single

   ''' <summary>
   ''' Get or set the quantity filled.
   ''' </summary>
   ''' <remarks>
   ''' This gives you the amount that has been filled since the order was placed.  When the order is
   ''' first placed, this is zero.  
   ''' <seealso cref="Quantity"/>
   ''' <seealso cref="QuantityFilledLast"/>
   ''' <seealso cref="QuantityRemaining"/>
   ''' </remarks>
   Property QuantityFilled() As Single

   ''' <summary>
   ''' Get or set the quantity remaining to be filled.
   ''' </summary>
   ''' <remarks>
   ''' When the order is first placed, this equals the Quantity.  As fills are reported, this value
   ''' decreases.
   ''' <seealso cref="Quantity"/>
   ''' <seealso cref="QuantityFilledLast"/>
   ''' <seealso cref="QuantityFilled"/>
   ''' </remarks>
   Property QuantityRemaining() As Single

   ''' <summary>
   ''' Get or set the quantity filled in the current position
   ''' </summary>
   ''' <value> Single </value>
   ''' <returns> quantity in position</returns>
   ''' <remarks>For Spread Orders.</remarks>
   Property QuantityInPosition() As Single


    ''' <summary>
    ''' Determines if the order is able to be modified.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Property Replaceable() As Boolean


    ''' <summary>
    ''' Specifies the destination to which the order is to be routed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Route() As String

    ''' <summary>
    ''' Get or set the limit price
    ''' </summary>
    ''' <remarks> It represents the worst price that the trader will accept.</remarks>
    Property LimitPrice() As Double

    ''' <summary>
    ''' Get or set the Stop Price
    ''' </summary>
    Property StopPrice() As Double


    ''' <summary>
    ''' Get or set whether or not the point at which order is triggered is Dependent on exchange e.g. Last Trade, Bid/Ask, Mark, etc.
    ''' </summary>
    Property StopLossType() As Boolean

   ''' <summary>
   ''' Order TIF
   ''' </summary>
   ''' <remarks>
   ''' defined in order execution database, table enuOrderTIF
   ''' </remarks>
   <System.Runtime.InteropServices.Guid("03817595-BFBD-4DFE-95EC-593E267E6AB2")> _
   Enum enuTimeInForce
      ''' <summary>
      ''' Positional values run from 0 to 6 and match the enuOrderTIF table; enuGTC, for example, is
      ''' 4. IOrderSupport lists allowed TIFs as these values, and IOrder.TimeLimit is an Integer
      ''' limited to the codes listed there, so it carries these same numbers. An unset TimeInForce
      ''' reads as enuNone.
      ''' </summary>
      enuNone
      enuDay
      enuDayNB
      enuDayPlus
      enuGTC
      enuIOC
      enuOPG
   End Enum

   ''' <summary>
   ''' Get or set when the order terminates.
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property TimeInForce() As enuTimeInForce

   ''' <summary>
   ''' Get or set when the order terminates.
   ''' </summary>
   ''' <returns></returns>
   ''' <remarks>
   ''' Allowed values are the Time In Force codes listed in the broker's Order Support for the order's symbol type.
   ''' </remarks>
   ''' <seealso cref="IOrderSupport"/>
   Property TimeLimit() As Integer

   ''' <summary>
   ''' Set the order to be placed at a specified date and time according to the order clock time.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' This is only used for placing an order-at-time, and the time cannot be changed after the order is acknowledged.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property OrderAtTime() As Date

	'The Token to track trades
	Property Token() As String

	''' <summary>
	''' Get or set a message for the order.
	''' </summary>
	''' <remarks></remarks>
	Property Message() As String

    ''' <summary>
    ''' Direction to Offset an order.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.Guid("7392334A-3F49-4E4A-AA46-E2307F5FABBA")> _
    Enum enuOffsetDirection
        ''' <summary>
        ''' Positional values run from 0 to 11 and are not grouped by side. enuBelowOpen is 10 and
        ''' enuAboveOpen is 11, placed after the Prior members, so above or below cannot be inferred
        ''' from a number or range. An unset direction reads as enuAboveClose. Add new members at
        ''' the end.
        ''' </summary>
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior
        enuBelowOpen
        enuAboveOpen
    End Enum

    ''' <summary>
    ''' Determines the unit the order offset is to be placed in.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.Guid("AAF16252-791C-4BEF-9475-B7FD73EF3C59")> _
    Enum enuOffsetUnit
        ''' <summary>
        ''' Positional values run from 0 to 4. enuOffsetUnitNone is 0, so an unset unit means no
        ''' offset unit rather than ATR or percent.
        ''' </summary>
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
    End Enum


End Interface
