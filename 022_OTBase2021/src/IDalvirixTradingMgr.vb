' Declares COM-visible enums for the outcome of an order modification, how long an order stays
' active, and the transaction side.
Imports System.Runtime.InteropServices


<GuidAttribute("10BE1986-D549-4DFD-A01B-A813DFC61AB7")>
Public Enum enuOrderModification
    ''' <summary>
    ''' Only 0 means success; each nonzero value names a failure.
    ''' </summary>
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError = 1
    enuOrderModificationAlreadyExecuted = 2
    enuOrderModificationUnknownOrder = 3
End Enum

<GuidAttribute("BAE06705-D903-4BC3-B2D8-7692A3CB8C44")>
Public Enum enuOrderTimeFrame
    ''' <summary>
    ''' The count starts at 1, so the later members are 2 to 5 and 0 is not a time frame.
    ''' </summary>
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled
    enuOrderTimeFrameGoodForDayAfterHours
    enuOrderTimeFrameGoodTillCancelledAfterHours
    enuOrderTimeFrameImmediateOrCancel
End Enum

<GuidAttribute("175F6CED-B848-4ABE-8CD4-51865C7CCF1C")>
Public Enum enuOrderTransactions
    ''' <summary>
    ''' Implicit values run from 1 to 6, ending with enuOrderTransactionsNone at 5 and
    ''' enuOrderTransactionsInLong at 6.
    ''' </summary>
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell
    enuOrderTransactionsSellShort
    enuOrderTransactionsCover
    enuOrderTransactionsNone
    enuOrderTransactionsInLong
End Enum
