''' <summary>
''' Units for a money zone increment, 1 to 3, with 0 meaning none.
''' </summary>
<System.Runtime.InteropServices.Guid("BA1897D6-0D52-4598-95B5-57EF6E295070")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum
