Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Runtime.InteropServices.Guid("1671B27B-65C6-48FD-8AD9-534B7437F99B")> _
Public Enum enumNotifyPriority
	''' <summary>
	''' Numeric order rises with priority: Highest2 is 2 and Highest1 is 3, the higher one.
	''' </summary>
	enuLowest = 0 '.. lowest
	enuMedium '.. low
	enuHighest2 '.. high
    enuHighest1 '.. highest
End Enum
<Runtime.InteropServices.Guid("69A581D2-3A39-49A4-A4E8-147A5F991BD3")> _
Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun = 2
End Enum
<Runtime.InteropServices.Guid("B57C2801-A923-4D0F-BEB4-2242B86E36D0")> _
Public Enum enumShutdownMethod
	enuFileExit = 0
	enuExitOT = 1
	enuUnload = 2
	enuEnd = 3
	enuExitProcess = 4 '.. VB End Statement skips a lot of necessary shut down stuff, such as dbase cleanup
	enuWMCLOSE = 5
End Enum
<Runtime.InteropServices.Guid("63364081-A79D-4570-9928-F8291BE12B6C")> _
Public Enum enumVBAScriptType
	enuInvalid = 0
	''' <summary>
	''' StartEnum and Indicator share 1, so StartEnum to EndEnum spans every concrete type, leaving
	''' out Invalid and Any.
	''' </summary>
	enuStartEnum = 1
	enuIndicator = 1
	
	enuSystem '.. = 2 (inc, decreased automatically)
	enuStop '.. = 3
	enuFloatFunc '.. = 4
	enuBoolFunc '.. = 5
	enuTechFormula '.. = 6
	enuColorChartsFunc '.. = 7
	enuNamedFormulas '.. = 8
	enuOmniPilot '.. = 9
	enuFilter '.. = 10
	enuTradePlans '.. = 11
	enuMeasurement '.. = 12
	enuSetupFunc '.. = 13
	''' <summary>
	''' Explicit 13 equals SetupFunc; a type added above must raise this, and Any follows it.
	''' </summary>
	enuEndEnum = 13
	
	enuAny '.. = 14 to facilitate adding enumerated types (see dbase, script dbase2provider, GetScripts method)
End Enum
