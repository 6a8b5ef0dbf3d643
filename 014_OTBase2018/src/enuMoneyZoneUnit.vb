<System.Runtime.InteropServices.GuidAttribute("EA1BE653-4135-431F-A9F5-71B2A0FCA06C")> _
Public Enum enuMoneyZoneUnit

    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2 ' Adds the specified value to the previous price level
    ''' <summary>
    ''' Example: a value of 3 with an Increment of 0.25 adds 0.75 to the previous level.
    ''' </summary>
    enuMoneyZoneUnitIncrements = 3 ' Adds the specified value*Increment to the previous price level
End Enum
