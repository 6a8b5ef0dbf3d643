''' <summary>
''' Starts at 1, so zero, the value an unset field holds, is not a valid reference.
''' </summary>
<System.Runtime.InteropServices.Guid("B22574C0-9A53-48ED-8F56-936FBFB0C9B6")> _
Public Enum enuCommissionReference
    enuShareContract = 1 ' charge commission per share/contract
    enuTrade = 2 ' charge commission per trade (Symbol-Side-Quantity-Trader-Order Type)
End Enum
