' Selects single-symbol allocation (0) or buying-power allocation (1).
Imports System.Runtime.InteropServices

<Guid("CC852FE5-C9A6-41A4-B582-411F605832D2")>
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower
End Enum
