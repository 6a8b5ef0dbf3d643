' Chooses between single-symbol allocation (0) and buying-power (1) modes.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("3353515E-D8E9-447C-AFF5-77C8B01ACB63")> _
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower
End Enum
