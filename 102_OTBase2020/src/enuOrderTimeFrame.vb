Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' Values start at 1 and no member is 0, so an unset variable of this type holds no named time
''' frame.
''' </summary>
<Guid("34563645-7C84-43AA-9F19-3802C9CBBB21")>
Public Enum enuOrderTimeFrame
	enuOrderTimeFrameGoodForDay = 1
	enuOrderTimeFrameGoodTillCancelled = 2
	enuOrderTimeFrameGoodForDayAfterHours = 3
	enuOrderTimeFrameGoodTillCancelledAfterHours = 4
	enuOrderTimeFrameImmediateOrCancel = 5 'reserved for system use; not to be used in Toolbar
End Enum
