Imports System.Runtime.InteropServices

''' <member name="enuOrderTransactionsInLong">specify that we should sell a portion of the position</member>
<Guid("B685C10E-2C6A-4868-BA30-AC3825A93A89")> Public Enum enuOrderTransactions
  ''' <summary>
  ''' Values start at 1, so 0 names no transaction; enuOrderTransactionsNone is 5, not 0.
  ''' </summary>
  enuOrderTransactionsBuy = 1
  enuOrderTransactionsSell = 2
  enuOrderTransactionsSellShort = 3
  enuOrderTransactionsCover = 4
  enuOrderTransactionsNone = 5
''' <member name="enuOrderTransactionsInLong">specify that we should sell a portion of the position</member>
  enuOrderTransactionsInLong = 6
End Enum
