' Describes one time zone by its id and Double biases. It offers daylight-range testing and date
' conversion from or to another INSTimeZone, with each conversion taking a bUseDST flag.
Option Strict On
<Runtime.InteropServices.Guid("AC82BFB5-4FCC-4C4E-9996-3367575707D9")> Public Interface INSTimeZone

  ReadOnly Property Id As enuNSTimeZone
  Function DateInDaylightRange(ByVal dDate As Date) As Boolean
  ReadOnly Property Bias As Double
  ReadOnly Property StandardBias As Double
  ReadOnly Property DaylightBias As Double
  ReadOnly Property DiffGMT As Double
  Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date

End Interface
