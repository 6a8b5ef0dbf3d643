' Selects the drawing tool or graph object a chart works with, from plain lines and rays through
' signals, Fibonacci and Gann tools to shapes, with consecutive values 0 to 31.
Imports System.Runtime.InteropServices

' 8-02-2015 - Added new graph mode enuGraphModeInRange/enuGraphModeOutRange
<Guid("AF4EB757-6AD8-46E0-9C5F-CB1B985B8F7D")> Public Enum enuPCDGraphMode
  ''' <summary>
  ''' Zero is the value an unset variable of this type holds, so a fresh variable reads as no tool
  ''' selected.
  ''' </summary>
  enuGraphModeNone = 0
  enuGraphModeLine = 1
  enuGraphModeSupport = 2
  enuGraphModeSegment = 3
  enuGraphModeRay = 4
  enuGraphModeText = 5
  enuGraphModeAlert = 6
  enuGraphModeEights = 7
  enuGraphModeLongSignal = 8
  enuGraphModeReinforcingLongSignal = 9
  enuGraphModeShortSignal = 10
  enuGraphModeReinforcingShortSignal = 11
  enuGraphModeFibonacciRetracement = 12
  enuGraphModeRewardRisk = 13
  enuGraphModeDelete = 14
  enuGraphModeFulcrum = 15
  enuGraphModePitchfork = 16
  enuGraphModeRegressionChannel = 17
  enuGraphModeFibonacciArc = 18
  enuGraphModeGannFan = 19
  enuGraphModeTironeLevels = 20
  enuGraphModeCycleLines = 21
  enuGraphModeFibonacciExt = 22
  enuGraphModeArc = 23
  enuGraphModeEllipse = 24
  enuGraphModeRectangle = 25
  enuGraphModeParallelLines = 26
  enuGraphModeVLine = 27
  enuGraphModeArrow = 28
  enuGraphModeTarget = 29
  enuGraphModeInRange = 30
  enuGraphModeOutRange = 31

End Enum
