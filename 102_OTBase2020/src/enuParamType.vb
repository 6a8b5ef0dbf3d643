' Kinds of value a parameter can hold, numbered 0 (float) to 6 (plot).
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C6DFCA77-7156-4EA7-85D6-85C09B52CED9")>
Public Enum enuParamType
	enuParamTypeFloat
	enuParamTypeInteger
	enuParamTypeBoolean
	enuParamTypeString
	enuParamTypeEnum
	enuParamTypePeriod
	enuParamTypePlot
End Enum
