' Order transaction kinds numbered 1 to 6.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("70EA50D9-00F3-4A36-8260-CD3DC329C129")> Public Enum enuOrderTransactions

    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell
    enuOrderTransactionsSellShort
    enuOrderTransactionsCover
    ''' <summary>
    ''' Value 5, not 0, so a zero-initialized value is not enuOrderTransactionsNone.
    ''' </summary>
    enuOrderTransactionsNone
    enuOrderTransactionsInLong

End Enum
