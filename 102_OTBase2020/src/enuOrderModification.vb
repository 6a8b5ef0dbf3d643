' Result codes for modifying an order: zero means success, and nonzero values name the failure.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("9F76B85F-1F0A-4E51-B332-D2161B5490B4")>
Public Enum enuOrderModification
	enuOrderModificationSuccess = 0
	enuOrderModificationUnknownError = 1
	enuOrderModificationAlreadyExecuted = 2
	enuOrderModificationUnknownOrder = 3
End Enum
