''' <summary>
''' Indicator categories numbered one to eight, such as price-based, oscillator and volume-based,
''' with zero reserved for an unknown type.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("8315F1B8-FF0A-4ECF-A0FB-5189E33065AB")> _
Public Enum enuIndicatorType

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
