''' <summary>
''' Describes one order leg: its order class, option expiry, moneyness offset, roll, contract, share
''' of the quantity, and whether it is long and a leg.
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
