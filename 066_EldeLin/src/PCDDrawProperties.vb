''' <summary>
''' Drawing property ids of the host's charting control, in blocks (0, 17, 2000, 3000, 4000,
''' 18000) as enuGraphProperty groups them; each member of a block takes the next id.
''' </summary>
Public Enum PCDDrawProperties
    ' BlockID 0
    GraphTextFont = 0
    TextColor = 1

    ' BlockID 17
    LinePropStyle = 17
    LinePropWidth = 18
    LinePropColor = 19
    LinePropTag = 20
    LineSignalDirection = 21
    LinePropDate1 = 22
    LinePropDate2 = 23
    LinePropPrice1 = 24
    LinePropPrice2 = 25
    LinePropPriceR1 = 26
    LinePropPriceR2 = 27

    ' BlockID 2000
    LinePropAlert = 2000
    LinePropAlertEnabled = 2001
    PatternAlerts = 2002
    UncluterPivots = 2003

    ' BlockID 3000
    LinePropDCMode = 3000
    LinePropDataType = 3001
    LinePropPrice1Result1 = 3002
    LinePropPrice2Result1 = 3003
    LinePropPriceR1Result1 = 3004
    LinePropPriceR2Result1 = 3005

    ' BlockID 4000
    AlertCounter = 4000
    AlertNotification = 4001

    ' BlockID 18000
    GraphPoints = 18000
    GraphPointsR = 18001
End Enum
