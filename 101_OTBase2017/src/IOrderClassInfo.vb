''' <summary>
''' Property bag for one leg of an order: its order class, direction, share of quantity, and option
''' expiration, offset, roll and contract.
''' </summary>
Public Interface IOrderClassInfo


    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffsetAmount() As Single
    Property OptionRoll() As Integer
    Property OptionContract() As IOption
    Property QuantityPercent() As Single
    Property IsLong() As Boolean
    Property IsLeg() As Boolean

End Interface
