' Lists calculation kinds numbered from Volatility = 1 up to DynamicTarget = 12; the last five
' members drop "Type" from the common prefix.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("4DB30F72-FE1E-4C01-BA13-526C3541A5BC")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines
    enuDPCalculationTypePivotPoints
    enuDPCalculationTypeMedian
    enuDPCalculationTypeSimpleMovAvg
    enuDPCalculationTypeCOTNetLongData
    enuDPCalculationTypePointAndFigure
    enuDPCalculationSWLevels
    enuDPCalculationEquityCurve
    enuDPCalculationOptionPLCurve
    enuDPCalculationWildersPivots
    enuDPCalculationDynamicTarget
End Enum
