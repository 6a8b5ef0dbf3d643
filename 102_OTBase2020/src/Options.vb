' Declares option-related records. The same eight fields appear once in Single and once in Double
' precision. A third record describes option curves with a positions list, a stock price, dates,
' fixed profit and loss lines, and label flags.
Imports System.Runtime.InteropServices

#Region "TypeIVParams"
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
#End Region

#Region "TypeIVParamsDouble"
''' <summary>
''' Mirrors TypeIVParams field for field. Moving values into TypeIVParams narrows each Double to
''' Single.
''' </summary>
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
#End Region

#Region "TypeOptionCurvesInfo"
<Guid("1232D2F4-6DAD-43BD-81C4-0867EFB333E6")> Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' This is a List reference: it is Nothing until assigned, and it is shared rather than copied
    ''' when the structure is copied.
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
#End Region
