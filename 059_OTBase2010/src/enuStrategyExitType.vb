' Exit filter with Any at 0 and the rest implicit: Mechanical 1, NextPivotPoint 2.
Imports System.Runtime.InteropServices

<Guid("60B6E68B-5879-446A-8A6F-BB88D0DC9352")> Public Enum enuStrategyExitType
  enuAny = 0
  enuMechanical
  enuNextPivotPoint
End Enum
