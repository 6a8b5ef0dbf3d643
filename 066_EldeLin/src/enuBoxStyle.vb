' Box drawing style. Both is 3, the sum of Simple and X.
Imports System.Runtime.InteropServices

<Guid("783330F9-85B9-4DB6-B628-0B0703A87133")> _
Public Enum enuBoxStyle As Integer
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum
