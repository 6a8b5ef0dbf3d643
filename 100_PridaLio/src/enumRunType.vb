' Kind of run: partial (1) or full (2). No member is 0.
Imports System.Runtime.InteropServices
<Guid("849A2179-1A99-45D6-AE4D-D66DE1AFD560")> Public Enum enumRunType
    enuPartialRun = 1
    enuFullRun = 2
End Enum
