' System categories, oscillator 0 through divergence 4, later values implicit.
Imports System.Runtime.InteropServices

<Guid("6130025A-9236-4BA1-A3B5-B24D78D06D0B")> Public Enum enuSystemClass
  enuSystemClassOscillator = 0
  enuSystemClassMovingAverage
  enuSystemClassTrend
  enuSystemClassPattern
  enuSystemClassDivergence
End Enum
