' Collects what an option profit-and-loss curve needs: positions, stock price, entry value, date
' span, commission, fixed profit and loss lines, and label options.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("A2A021D7-2ECE-460D-B42D-D87D8B9416EC")> _
Public Structure TypeOptionCurvesInfo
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
