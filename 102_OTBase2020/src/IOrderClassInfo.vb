' Holds per-leg order settings: an IOrder.enuOrderClass, option expiration, ITM, offset and roll
' values, an option contract, a quantity percentage, and long and leg flags.
Option Strict On
Option Explicit On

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
