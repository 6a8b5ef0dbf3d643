' Declares a COM-visible choice of historical, current or all data, with explicit values 0 to 2.
Imports System.Runtime.InteropServices

<GuidAttribute("0B41F003-BFEB-4F30-B217-BF8B4447864A")>
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum
