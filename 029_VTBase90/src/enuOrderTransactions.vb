<System.Runtime.InteropServices.Guid("BB85E058-A29B-47D9-9594-9D93EF055AF6")> _
Public Enum enuOrderTransactions
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    ''' <summary>
    ''' None is 5, not 0, so an unset value of 0 is not None.
    ''' </summary>
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6 ' this is used to indicate that order is price hotkey in long
End Enum
