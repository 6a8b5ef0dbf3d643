' Whether allocation is defined per single symbol or from buying power.
Imports System.Runtime.InteropServices

<Guid("1C65CF47-AC55-45C0-B198-EB8D9C4479DD")> _
Public Enum enuAllocationMode As Integer
    enuDefineSingleSymbolAllocation = 0
    enuDefineBuyingPower = 1
End Enum
