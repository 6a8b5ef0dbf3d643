' Alert direction: both (0), long (1) or short (2).
Imports System.Runtime.InteropServices

<Guid("897C5CC5-3232-46A7-B156-D84EC39536BF")> Public Enum enuSignalAlertDirections
  Both = 0
  SigLong = 1
  SigShort = 2
End Enum
