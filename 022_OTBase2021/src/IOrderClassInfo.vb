''' <summary>
''' Groups per-leg settings: an integer leg ID, an IOrder.enuOrderClass, option selection values, a
''' quantity percentage and long and leg flags.
''' </summary>
Public Interface IOrderClassInfo
    Property LegID() As Int32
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
