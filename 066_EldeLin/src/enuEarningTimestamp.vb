' Two earnings timing markers with fixed explicit integer values, not ordinals.
Imports System.Runtime.InteropServices

<Guid("9FB72F19-20EC-40e7-B801-9AD1155CF230")>
Public Enum enuEarningTimestamp
    enuTimeStampPreMarket = 93000
    enuTimeStampPostMarket = 160000
End Enum
