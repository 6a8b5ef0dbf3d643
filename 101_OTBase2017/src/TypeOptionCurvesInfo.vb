' Collects the positions, stock price, entry value, date range, commission per contract, fixed
' profit and loss lines and label choices used for option curves.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("5701FC54-DFEA-41F8-BFCB-D53C12AC4BF9")> Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' This is Nothing in a default instance, so the list has to be created before positions are
    ''' added; copies of the structure share the same list.
    ''' </summary>
    Dim colPositions As List(Of CPositionInfo)
    Dim fStockPrice As Single
    Dim fPositionValueAtEntry As Single
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim bDirty As Boolean
    Dim fCommissionPerContract As Single
    Dim dMultiplierDate As Date
    Dim bDrawFixedLoss As Boolean
    Dim fFixedLoss As Single
    Dim bDrawFixedProfit As Boolean
    Dim fFixedProfit As Single
    Dim bLabelPercGain As Boolean
    Dim bLabelPoints As Boolean
    Dim bLabelTotalGain As Boolean
    Dim nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify
End Structure
