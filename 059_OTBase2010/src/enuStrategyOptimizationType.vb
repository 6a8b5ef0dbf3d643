' Optimization filter: Any 0, NonOptimized 1, Optimized 2, the last two implicit.
Imports System.Runtime.InteropServices

<Guid("4EFDC3CF-62F3-41DA-B4B6-1FDC8724AE10")> Public Enum enuStrategyOptimizationType
  enuAny = 0
  enuNonOptimized
  enuOptimized
End Enum
