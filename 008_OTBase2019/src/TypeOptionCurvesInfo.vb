' Carries the inputs for drawing option position curves. These are the CPositionInfo list, stock
' price and position value at entry, a date range, per-contract commission, fixed loss and profit
' lines with their toggles, and label choices and justification.
Imports System.Runtime.InteropServices

<Guid("8E9B87F0-DCC8-4130-83BD-EBC479C0E249")> _
Public Structure TypeOptionCurvesInfo
    Public colPositions As Generic.List(Of CPositionInfo)
    Public fStockPrice As Single
    Public fPositionValueAtEntry As Single

    Public dStartDate As Date
    Public dEndDate As Date

    Public bDirty As Boolean

    Public fCommissionPerContract As Single

    Public dMultiplierDate As Date

    Public bDrawFixedLoss As Boolean
    Public fFixedLoss As Single

    Public bDrawFixedProfit As Boolean
    Public fFixedProfit As Single

    Public bLabelPercGain As Boolean
    Public bLabelPoints As Boolean
    Public bLabelTotalGain As Boolean

    Public nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify

End Structure
