<System.Runtime.InteropServices.GuidAttribute("D14A6D60-F906-4D82-B936-803F2848ADB8")> _
Public Enum enuOrderTransactions

    enuOrderTransactionsBuy = 1     ' buy
    enuOrderTransactionsSell = 2    ' sell
    enuOrderTransactionsSellShort = 3 ' sell short
    enuOrderTransactionsCover = 4   ' cover/buy to cover
    ''' <summary>
    ''' Values start at 1, so None (5) is an explicit no-action value, distinct from zero.
    ''' </summary>
    enuOrderTransactionsNone = 5    ' No Action for the bar
    enuOrderTransactionsInLong = 6


End Enum

' Enum enuOrderTransactions
