' Negative codes only: long current to distant is -1 to -3, short -4 to -6, then none and both.
Imports System.Runtime.InteropServices

<Guid("BEDB4C4C-6B5D-470F-970F-5DB5AF3207CF")> Public Enum enuPatternDirection
  enuLongCurrent = -1
  enuLongRecent = -2
  enuLongDistant = -3
  enuShortCurrent = -4
  enuShortRecent = -5
  enuShortDistant = -6
  enuNone = -7
  enuBoth = -8
End Enum
