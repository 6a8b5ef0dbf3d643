' Position kinds; enuInvalid is -1, so zero-initialized values mean enuOther.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("B420FF9F-14FA-4adf-A31A-94209D7BAC89")> Public Enum PositionType
  enuInvalid = -1
  enuOther = 0
  enuOptions = 1
  enuSideBySide = 2
End Enum
