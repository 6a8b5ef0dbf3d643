' Data type a sort compares: single (0), integer (1), string (2).
Imports System.Runtime.InteropServices

<Guid("252690A2-FC7A-4AD9-90E9-EEAB592FB7F6")> Public Enum enuSortType
  enuDataSingle
  enuDataInteger
  enuDataString
End Enum
