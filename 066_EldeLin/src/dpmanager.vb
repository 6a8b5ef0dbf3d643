' Three COM-visible enums: kinds of calculation, kinds of confirmation and kinds of data-change
' notification.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices


''' <summary>
''' Explicit values run 1 to 12; no member is 0, so a default-initialized value names no calculation
''' type.
''' </summary>
<Guid("36DCE01B-F96B-4576-853A-EE21703A7387")> Public Enum enuDPCalculationType

    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12

End Enum

<Guid("AE8ADEE3-4FDE-44F9-A9F2-F217F1D63838")> Public Enum enuDPConfirmation

    ''' <summary>
    ''' The only enum here that starts at 0, so enuDPConfirmationTimeFrame is the default.
    ''' </summary>
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4

End Enum

<Guid("3C457511-BED6-4476-BD92-E9D75BCE2111")> Public Enum enuDataChangedType

    ''' <summary>
    ''' Values run 1 to 5, with none at 0.
    ''' </summary>
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5

End Enum
