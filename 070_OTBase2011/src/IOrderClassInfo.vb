'	Class information of an order or an order leg.
Public Interface IOrderClassInfo

   ''' <summary>
   ''' Get or set the leg ID.
   ''' </summary>
   Property LegID() As Integer

   ''' <summary>
   ''' Get or set the order class.
   ''' </summary>
   Property OrderClass() As IOrder.enuOrderClass

   ''' <summary>
   ''' Get or set the option expiration.
   ''' </summary>
   Property OptionExpiration() As Integer

   ''' <summary>
   ''' Get or set whether the option is in the money.
   ''' </summary>
   Property OptionITM() As Boolean

   ''' <summary>
   ''' Get or set the option offset amount.
   ''' </summary>
   Property OptionOffsetAmount() As Single

   ''' <summary>
   ''' Get or set the option contract.
   ''' </summary>
   Property OptionContract() As IOption

   ''' <summary>
   ''' Get or set the quantity percent.
   ''' </summary>
   Property QuantityPercent() As Single

   ''' <summary>
   ''' Get or set whether it is long.
   ''' </summary>
   Property IsLong() As Boolean

   ''' <summary>
   ''' Get or set whether it is a leg.
   ''' </summary>
   Property IsLeg() As Boolean

End Interface
