' Method for the ratio between a symbol pair, from price ratio 0 to SDR ratio 4.
Option Strict Off
Option Explicit On

Public Enum enuSymPairRatioMethod
    PriceRatio = 0
    BetaRatio = 1
    Division = 2
    ATRRatio = 3
    SDRRatio = 4
End Enum
