Imports System.Runtime.InteropServices

' 5/25/2010 - Added Range periodicity
<Guid("55A3172A-0621-4309-8AB7-6D863C33EE2B")> Public Enum enuPeriodicity
  ''' <summary>
  ''' enuPeriodInvalid is -100, far below the real periodicities, which run from Range (-2) to
  ''' Yearly (6).
  ''' </summary>
  enuPeriodInvalid = -100
  enuPeriodRange = -2
  enuPeriodVolume = -1
  enuPeriodTicks = 0
  enuPeriodMinutes = 1
  enuPeriodDaily = 2
  enuPeriodWeekly = 3
  enuPeriodMonthly = 4
  enuPeriodQuarterly = 5
  enuPeriodYearly = 6
' not actually a periodicity type.  used to process all periodicities.
' is the largest value in the array sized to this enum.
  enuPeriodAll = 255
End Enum
