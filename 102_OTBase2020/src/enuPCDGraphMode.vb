' Drawing tools a chart can be in, numbered from 0 for none up to 34. Every member from Support
' onward is implicit, so its position sets its number.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("CC474CDA-765C-4C9C-9C30-FC6D21493B80")>
Public Enum enuPCDGraphMode
	enuGraphModeNone = 0
	enuGraphModeLine

	'Do not re-order these enumerations: order is crucial throughout all Toolbar graphics
	enuGraphModeSupport
	enuGraphModeSegment
	enuGraphModeRay
	enuGraphModeText
	enuGraphModeAlert
	enuGraphModeEights
	enuGraphModeLongSignal
	enuGraphModeReinforcingLongSignal
	enuGraphModeShortSignal
	enuGraphModeReinforcingShortSignal
	enuGraphModeFibonacciRetracement
	enuGraphModeRewardRisk
	enuGraphModeDelete
	enuGraphModeFulcrum
	enuGraphModePitchfork
	enuGraphModeRegressionChannel
	enuGraphModeFibonacciArc
	enuGraphModeGannFan
	enuGraphModeTironeLevels
	enuGraphModeCycleLines
	enuGraphModeFibonacciExt
	enuGraphModeArc
	enuGraphModeEllipse
	enuGraphModeRectangle
	enuGraphModeParallelLines
	enuGraphModeVLine
	enuGraphModeArrow
	enuGraphModeTarget
	enuGraphModeInRange
	enuGraphModeOutRange
	enuGraphModeSineWave
	enuGraphModeSupResAlert
	''' <summary>
	''' The implicit run ends with SupResAlert at 33, so pinning EightsAlert to 34 keeps it next in
	''' line. Inserting a member above would push SupResAlert to 34 and collide with it.
	''' </summary>
	enuGraphModeEightsAlert = 34
End Enum
