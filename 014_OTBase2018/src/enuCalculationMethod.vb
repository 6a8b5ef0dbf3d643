' Net (0) or percent (1); used by TypeTradeCommissions.nCalculationMethod.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("0184C3C7-592C-4197-83F3-D8AE5B1E497C")> _
Public Enum enuCalculationMethod
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum
