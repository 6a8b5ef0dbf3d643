''' <summary>
''' Holds option-finder data in three structures. Two carry the same eight fields, five IV slots,
''' their average and volume and open-interest sums, one in Single and one in Double precision. The
''' third bundles the settings of one Option Curves timeframe.
''' </summary>
Public Structure TypeIVParams
    Dim IVA As Single
    Dim IVB As Single
    Dim IVC As Single
    Dim IVD As Single
    Dim IVE As Single
    Dim IVAvg As Single
    Dim VolSum As Single
    Dim OISum As Single
End Structure

Public Structure TypeIVParamsDouble
    Dim IVA As Double
    Dim IVB As Double
    Dim IVC As Double
    Dim IVD As Double
    Dim IVE As Double
    Dim IVAvg As Double
    Dim VolSum As Double
    Dim OISum As Double
End Structure

<System.Runtime.InteropServices.Guid("7E031DA2-082F-4441-BFFA-EB2BCC1CC869")> _
Public Structure TypeOptionCurvesInfo 'Timeframe settings information container for Option Curves
    ''' <summary>
    ''' List is a reference type, so copying this structure shares one position list between the
    ''' copies; it stays Nothing until assigned.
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
