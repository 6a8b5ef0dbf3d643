' Options simulation data sources 1 to 4; none is 0.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
<Guid("C9B41424-4B16-4F61-98FD-E13560AF52B6")> Public Enum enuOptionsSimData

  enuModeling = 1
  enuActualLast = 2
  enuActualBidAsk = 3
  enuMeanBidAsk = 4

End Enum
