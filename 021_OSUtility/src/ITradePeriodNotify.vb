' Declares the callback that receives a trade-period object together with a change type,
' periodicity and compression.
Option Strict Off
Option Explicit On

Imports EldeLin

<System.Runtime.InteropServices.Guid("768ECE29-CFC8-481B-A310-298A44211746")> _
Public Interface ITradePeriodNotify

   Enum enuTradePeriodChangedType

      enuTradePeriod_ObjectUsage = 0
      ''' <summary>
      ''' Implicitly 1.
      ''' </summary>
      enuTradePeriod_ObjectChanged

   End Enum

   Sub NotifyChange(ByVal oTradePeriodPC As INSTradePeriodPC, _
         ByVal nMessage As enuTradePeriodChangedType, _
         ByVal nPeriodicity As enuPeriodicity, _
         ByVal nCompression As Short)

End Interface
