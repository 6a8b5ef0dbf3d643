' Enumerations for release status, update prompts, chart style, mouse interaction and test mode.
' The Guid attributes give each enum a fixed identity for COM interop.
Imports System.Runtime.InteropServices

<Guid("58283A74-C2A1-4835-BA4D-321DE2DB4800")> _
Public Enum enuBetaStatus
  enuBetaRelease = 0
  enuAlphaRelease = 1
  enuReleaseCandidate = 2
End Enum

<Guid("632865DD-7964-4A0C-8E2A-246937FCD47C")> _
Public Enum enuBetaUpdateAction
  enuBetaUpdateActionNone = 0
  enuBetaUpdateActionDoNotAsk = 1
  enuBetaUpdateActionNeverAgain = 3
  enuBetaUpdateActionAlways = 5
End Enum

<Guid("897812A4-D17E-4961-AC63-900FB757CE08")> _
Public Enum enuChartViewType
  enuBarChart = 0
  enuCandleChart = 1
  enuMountainChart = 2
  enuLineChart = 3
End Enum

<Guid("9A3E4AB3-7769-41B4-B5F9-6FE1B5F3D4DB")> _
Public Enum enuMouseMode
  enuMouseModeNormal = 0
  enuMouseModeZoom = 1
  enuMouseModeScroll = 2
  enuMouseModeShowBuys = 3
  enuMouseModeShowSells = 4
  ''' <summary>
  ''' 32 is bit 5, and every mode above it, 33 to 37, has that bit set, so a test by &gt;= 32 and a
  ''' test by And 32 pick out the same drawing modes.
  ''' </summary>
  enuMouseModeDrawingMask = 32 'All modes >= than this are used for draw lines, text, etc
  enuMouseModeLine = 33
  enuMouseModeText = 34
  enuMouseModeVLine = 35
  enuMouseModeHLine = 35
  enuMouseModeSelect = 36
  enuMouseModeDeleteLine = 37
End Enum

<Guid("80BEF638-2A4F-43c1-8965-26F419058604")> _
Public Enum enuTestMode
  enuTestTestMode = 0
  enuTestTrainMode = 1
End Enum
