' Sixteen consecutive drawing modes, 1 to 16, each naming how the pen combines with pixels already
' drawn, from all black to all white; 0 is not a member.
Imports System.Runtime.InteropServices

<Guid("91CD6402-6297-48D8-8189-66D4E3582D2F")> Public Enum enuPCDDrawMode
  enuDrawBlack = 1
  enuDrawNotMergePen = 2
  enuDrawMaskNotPen = 3
  enuDrawNotCopyPen = 4
  enuDrawMaskPenNot = 5
  enuDrawNot = 6
  enuDrawXorPen = 7
  enuDrawNotMaskPen = 8
  enuDrawMaskPen = 9
  enuDrawNotXorPen = 10
  enuDrawNop = 11
  enuDrawMergeNotPen = 12
  enuDrawCopyPen = 13
  enuDrawMergePenNot = 14
  enuDrawMergePen = 15
  enuDrawWhite = 16
End Enum
