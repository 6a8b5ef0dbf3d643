''' <summary>
''' Selects a calculation type, numbered 1 to 12 with no zero member, so a zero left by default
''' initialization matches none of them.
''' </summary>
<System.Runtime.InteropServices.Guid("FB204637-A408-420E-9346-4D57EB2D88C0")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    ''' <summary>
    ''' The names from 8 on drop the Type infix, but the values continue the same sequence.
    ''' </summary>
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12
End Enum
