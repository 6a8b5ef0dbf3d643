' Strategy exit filter: any 0, mechanical 1, or next pivot point 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C81580BE-C9C9-49BF-9DE4-294F3E98CAC7")>
Public Enum enuStrategyExitType
	enuAny
	enuMechanical
	enuNextPivotPoint
End Enum
