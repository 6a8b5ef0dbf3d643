Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' Values start at 1 and no member is 0; None is 5, so a default value is not None.
''' </summary>
<Guid("46EFF932-3017-429D-BBA7-B456061E5F97")>
Public Enum enuOrderTransactions
	enuOrderTransactionsBuy = 1
	enuOrderTransactionsSell = 2
	enuOrderTransactionsSellShort = 3
	enuOrderTransactionsCover = 4
	enuOrderTransactionsNone = 5
	enuOrderTransactionsInLong = 6 'reserved for system use; not to be used in Toolbar
End Enum
