''' <summary>
''' OrderClass uses the enum nested in IOrder, so outside that interface it must be written
''' IOrder.enuOrderClass.
''' </summary>
Public Interface IOrderClassInfo

    ' Associates a leg to an order for reference from the order class.
    Property LegID() As Integer

    ' Strategy implemented
    Property OrderClass() As IOrder.enuOrderClass

    ' Option expiration schedule used (0,1=regular, 2=weekly).
    ' If weekly and a regular expiration is in less than 3 weeks,
    ' OT will select a regular expiration.
    Property OptionExpiration() As Integer

    ' True if leg is defined as in the money..
    Property OptionITM() As Boolean

    ' Criteria type if not ITM (ex. $, %, Points)
    Property OptionOffsetAmount() As Single

    ' Roll option (currently means further expiration)
    Property OptionRoll() As Integer

    ' Option Contract for this leg (calculated/selected by OT trader)
    Property OptionContract() As IOption

    ' Percent of quantity to determine # of contracts for leg
    Property QuantityPercent() As Single

    ' True if a call is being bought for this leg.
    Property IsLong() As Boolean

    ' True if leg is defined.
    Property IsLeg() As Boolean

End Interface
