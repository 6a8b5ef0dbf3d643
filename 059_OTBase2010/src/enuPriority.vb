Imports System.Runtime.InteropServices

<Guid("E711DF60-A121-407D-9650-AC2FEE5A7207")> Public Enum enuPriority
  ''' <summary>
  ''' Lower value means higher priority: High is 0, Low is 2.
  ''' </summary>
  enuPriorityHigh = 0
  enuPriorityNormal = 1
  enuPriorityLow = 2
  enuPrioritySystem = 3 'To be used in the future. Still need to formalize what type of tasks will fall under a system priority.
End Enum
