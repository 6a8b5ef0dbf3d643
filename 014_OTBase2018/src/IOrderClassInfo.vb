''' <summary>
''' Describes one leg of an order: its class, direction, leg flag and share of the quantity, plus
''' option settings for expiration, in-the-money choice, offset amount, roll and a specific
''' contract. Unlike its neighbours, it carries no COM Guid.
''' </summary>
Public Interface IOrderClassInfo
    '==========================================================================================================
    '= Properties
    '==========================================================================================================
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
