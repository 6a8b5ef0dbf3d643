' Profile asset type: stocks 0, futures 1, funds 2, or -1 invalid.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("ED3A6E7A-55A7-47D4-8871-2BA3EAF38F44")>
Public Enum enuProfileType
	enuInvalid = -1
	enuStocks
	enuFutures
	enuFunds
End Enum
