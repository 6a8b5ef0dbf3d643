' System signal method: off 0, any 1, all 2, or percent 3.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("5B81FC44-79C2-457A-9C9B-D7A4FC1E6DF3")>
Public Enum enuSystemSignalsMethod
	enuSystemSignalsMethodOFF = 0
	enuSystemSignalsMethodANY = 1
	enuSystemSignalsMethodALL = 2
	enuSystemSignalsMethodPERCENT = 3
End Enum
