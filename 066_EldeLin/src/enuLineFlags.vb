' Two Short flag values, explicit and not sequential.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("61EB5EC9-C192-4EA6-99EB-33A44ACCF20E")> Public Enum enuLineFlags As Short
  B = 22
  BF = 38
End Enum
