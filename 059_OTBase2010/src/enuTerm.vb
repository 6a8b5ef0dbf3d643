Imports System.Runtime.InteropServices

' 6/6/2008 - Moved from bridge module bridgeenums.vb 
'  files - enums must be declared in a header file per VC rules
<Guid("03CD2FF6-6B4C-4D65-B1BA-F45FF5BED42D")> _
Public Enum enuTerm
  ''' <summary>
  ''' enuTermNone is -1, so Short, Medium and Long keep 0 to 2.
  ''' </summary>
  enuTermNone = -1
  enuTermShort = 0
  enuTermMedium = 1
  enuTermLong = 2
End Enum
