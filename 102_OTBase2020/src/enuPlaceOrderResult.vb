' Outcome codes for placing an order. 0 is success, 1 to 7 name failures, and 8 to 10 report the
' order as pending or pre-submitted.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("4923AD18-56EF-475C-A926-9E75F1E29ECF")>
Public Enum enuPlaceOrderResult
	enuPlaceOrderResultSuccess = 0
	enuPlaceOrderResultUnknownError = 1
	enuPlaceOrderResultUnknownSymbol = 2
	enuPlaceOrderResultNotEnoughMoney = 3
	enuPlaceOrderResultInvalidOrder = 4
	enuPlaceOrderResultCantShort = 5
	enuPlaceOrderResultNotUpTick = 6
	enuPlaceOrderResultRejected = 7
	enuPlaceOrderResultPendingSubmit = 8
	enuPlaceOrderResultPendingCancel = 9
	enuPlaceOrderResultPreSubmitted = 10
End Enum
