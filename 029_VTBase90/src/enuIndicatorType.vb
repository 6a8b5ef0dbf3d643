''' <summary>
''' Indicator categories 0 to 8, with 0 as unknown, so a default-initialized value reads as unknown
''' rather than as a real category.
''' </summary>
<System.Runtime.InteropServices.Guid("FD26F195-BBA0-4F04-BA3A-F71BB5BA4ED9")> _
Public Enum enuIndicatorType As Integer
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased = 1
    enuIndicatorTypePriceEnvelope = 2
    enuIndicatorTypeZeroBased = 3
    enuIndicatorTypeOscillator = 4
    enuIndicatorTypeLevel = 5
    enuIndicatorTypeAccumulation = 6
    enuIndicatorTypeCustomFilter = 7
    enuIndicatorTypeVolumeBased = 8
End Enum
