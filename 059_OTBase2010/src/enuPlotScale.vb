Imports System.Runtime.InteropServices

''' <summary>
''' Custom is 0; only the values 0 to 2 are defined.
''' </summary>
<Guid("F01AF45C-62F0-4F32-93F2-CBE5947E5A19")> Public Enum enuPlotScale
  enuPlotScaleCustom = 0
  enuPlotScalePrice = 1
  enuPlotScaleVolume = 2
'DONT USE 3(FOR ME) AS ONE SINCE PLOTSCALE (ONE IS GLOBAL)
'ALSO NOMINALLY DONT USE 4 SINCE GLOBALDATE IS ALWAYS 4
End Enum
