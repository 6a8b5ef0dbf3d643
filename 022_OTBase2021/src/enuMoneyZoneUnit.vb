Imports System.Runtime.InteropServices

'*** A Postiive number means Global Currency Counter (pays i.e. Sell the  symbol)
'*** A Negative number means Global Currency Base   (buys i.e. Buy the symbol)
<GuidAttribute("EACB11FB-261E-4E0D-9ABD-22AFF9A2C0F0")>
Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' Units run 0 to 3; an unset unit is enuMoneyZoneUnitNone.
    ''' </summary>
    enuMoneyZoneUnitNone
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
End Enum
