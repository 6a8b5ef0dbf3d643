Imports System.Runtime.InteropServices

' 5/18/2020 - Added enuSystemPlotTypeNone. In conjunction with setting system level param Plot=
' to Yes or No without affecting default system overlay settings; used enuSystemPlotTypeNone to
' indicate none of the selected overlays should be ploted.
<Guid("E35D733C-D221-443B-9A4A-96B2DD52B753")> Public Enum enuSystemPlotType
  ''' <summary>
  ''' None is -1, so Full stays 0 and Annotation and Both keep 1 and 2.
  ''' </summary>
  enuSystemPlotTypeNone = -1
  enuSystemPlotTypeFull = 0
  enuSystemPlotTypeAnnotation
  enuSystemPlotTypeBoth
End Enum
