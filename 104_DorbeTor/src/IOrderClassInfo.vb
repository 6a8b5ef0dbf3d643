' Describes how one order leg is chosen: its order class, option settings (expiration,
' in-the-money flag, offset, roll, contract), its share of the quantity as a percentage, and its
' direction.
Imports System

Public Interface IOrderClassInfo
#Region "Properties"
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
#End Region

End Interface
