' Handles chart right-clicks: RightClick receives which menu was hit, as a nested enum with fixed
' values 0 to 8, plus the X and Y coordinates as Single.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("5E3C8389-9DAD-459B-8C83-3B0C1575E958")> _
Public Interface INSChartMenuEvents
	<Guid("B016C8EF-07F2-4E03-97DD-685D2C3A565D")> _
	Enum enuChartRightClick
		enuChartRightClickMain = 0
		enuChartRightClickTemplates = 1
		enuChartRightClickTimeFrame = 2
		enuChartRightClickLockLeftDate = 3
		enuChartRightClickSymbol = 4
		enuChartRightClickSynchronization = 5
		enuChartRightClickAutoScale = 6
		enuChevronRightClick = 7
		enuStopsRightClick = 8
	End Enum

	Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface
