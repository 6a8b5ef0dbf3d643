' Describes one leg's order class, option selection, quantity share, and long and leg flags.
#Region "OrderClassInfo Interface"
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
#End Region
