' Input for drawing option position curves. It holds the positions list, stock price, entry value,
' date range, commission per contract, and optional fixed loss and profit lines with label
' switches.
Imports System.Runtime.InteropServices

<Guid("488C30D8-4DDB-4271-891E-8D072A292F4B")> _
    Public Structure TypeOptionCurvesInfo 'for plotting optionspositions
    ''' <summary>
    ''' A List is a reference, so copies of this structure share one positions list.
    ''' </summary>
    Public colPositions As List(Of CPositionInfo)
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
