' Money-zone period boundaries, historical scope and increment units, each numbered from 0.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
''' <summary>
''' The only enum here without a COM Guid.
''' </summary>
Public Enum enuMoneyZoneBoundaries
  enuDefault
  enuWeekly
  enuMonthly
  enuQuartly
End Enum

<Guid("D17521F4-292F-47AB-BA24-843DBB8BC51C")> Public Enum enuMoneyZoneHistorical

  enuHistorical
  enuCurrent
  enuAll

End Enum

<Guid("DC53B393-7726-4B47-A91D-C2D2CC4EAB9C")> Public Enum enuMoneyZoneUnit
  enuMoneyZoneUnitNone
  enuMoneyZoneUnitTicksPerIncrement
  enuMoneyZoneUnitPointsPerIncrement
  enuMoneyZoneUnitIncrements
End Enum
