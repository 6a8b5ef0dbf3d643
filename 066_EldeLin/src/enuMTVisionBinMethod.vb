' Bin-sizing methods 0 to 2, with enuAuto as the default.
Option Explicit On
Option Strict On

Public Enum enuMTVisionBinMethod
  enuAuto
  enuEqualSize
  enuCustom
End Enum
