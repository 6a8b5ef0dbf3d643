' Declares plain data structures passed between analysis, charting, ordering and option
' components, each tagged with a fixed GUID. Most use sequential layout with explicit marshaling,
' so field order is their unmanaged layout, and the MarshalAs attributes fix how booleans and
' strings are represented. Adding, removing or reordering fields in those structures changes every
' later offset seen by unmanaged code. The two IV parameter structures differ only in Single
' versus Double precision and carry no layout attributes.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <exclude/> _
<Guid("8EBEC999-3E3C-4D15-8C93-747AE50782A9")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeAnalyzeSettings
    Public bFixedMarketDate As Boolean
    Public dMarketDate As Date
    Public dStatsDate As Date
    Public bStatsAtLastBar As Boolean
    Public dLastOptimized As Date
    Public dBTEndDate As Date
    Public dBTRunDate As Date
    ''' <summary>
    ''' Bool marshals as a 4-byte Win32 BOOL. The Booleans in this structure without an attribute
    ''' use the default for struct fields, which is also a 4-byte BOOL.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
    Public dBTFixedStartDate As Date
    Public dBTFixedEndDate As Date
    Public nLenBT As Integer
    Public nLenFT As Integer
    Public bFloatingForwadTest As Boolean
    Public dFTFixedStartDate As Date
    Public dFTFixedEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date
    Public nUpdatePeriodicity As enuPeriodicity
    Public nUpdateCompression As Short
    Public nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' A nested structure field is embedded in place, so the layout of TypeTradeCommissions becomes
    ''' part of this structure's layout.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' This array has no MarshalAs attribute and so follows default array marshaling.
    ''' </summary>
    Public asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Int32
    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
End Structure

''' <exclude/> _
<Guid("16DAE75C-A966-470C-B8B4-64711E30DC9B")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' BStr marshals these strings as COM BSTRs.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' I4 pins these counts to 4-byte signed integers, which is already the size of a VB Integer.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure

''' <exclude/> _
<Guid("927A0D98-380B-4F66-AD2E-54EA0D82A112")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeOrderRec
    Public lSigEntryRec As Integer
    Public lSigEntryTBO As Integer
    Public nSigEntryMask As Integer
    Public lSigEntrySigIndex As Integer

    ''' <summary>
    ''' The exit group orders its fields differently from the entry group: sig index comes before
    ''' mask here, and after it in the entry fields. Copy between the groups by name, not by
    ''' position.
    ''' </summary>
    Public lSigExitRec As Integer
    Public lSigExitTBO As Integer
    Public lSigExitSigIndex As Integer
    Public nSigExitMask As Integer

    Public lEntryTBO As Integer
    Public lEntrySigIndex As Integer
    Public nEntryMask As Integer

    Public lExitTBO As Integer
    Public lExitSigIndex As Integer
    Public nExitMask As Integer

    Public nEntryExecution As Integer
    ''' <summary>
    ''' VariantBool marshals as a 2-byte VARIANT_BOOL with true as -1, unlike the 4-byte Bool used
    ''' in the settings structures above.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure

''' <exclude/> _
<Guid("938004AF-AFE1-495E-A948-A6173367B15D")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure

''' <exclude/> _
<Guid("3CD89AB2-D251-403F-9D6E-7BC9BAEB9AD2")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypePlotTemplate
    Public nType As enuPlotType
    ''' <summary>
    ''' The string is marshaled as a BSTR, and the interface-typed oPlottable field is marshaled as
    ''' a COM interface pointer by default.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone
End Structure


''' <exclude/> _
<Guid("A8CB0BB9-8F96-4DDF-AC97-04B0F94BA445")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
End Structure

''' <exclude/> _
<Guid("185F67C9-4E3C-424D-8CEF-34DC9E2F2AC8")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeResult
    ''' <summary>
    ''' Unlike the other string fields in this file, sItem has no MarshalAs attribute; both it and
    ''' the afValues array use default marshaling.
    ''' </summary>
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure

''' <exclude/> _
<Guid("9FAAAA5E-F366-4832-B108-02409838AB45")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeSortRecord
    ''' <summary>
    ''' An instrument key (symbol, country, exchange, type) and a record index come with one data
    ''' slot each of Single, Integer and String.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nRecord As Integer
    Public fDataSingle As Single
    Public nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Public sDataString As String
End Structure

''' <exclude/> _
<Guid("499FF1D9-6E2D-4AE0-A7B5-57547185516C")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    ''' <summary>
    ''' These flags use 2-byte VARIANT_BOOL marshaling, as in TypeOrderRec.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
End Structure


''' <exclude/> _
<Guid("8611B4C7-0123-41A3-94BF-CE10621490C2")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeCCSymbol
    ''' <summary>
    ''' Pairs an IOTDP data source with a Date; both fields use default marshaling.
    ''' </summary>
    Public dp As IOTDP
    Public fnDate As Date
End Structure

''' <exclude/> _
<Guid("02C799C3-0800-485E-B354-D4DE7E108660")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' colPositions is a generic List, which interop marshaling cannot represent, so this structure
    ''' stays on the managed side despite its layout attribute. Fixed loss and fixed profit are each
    ''' declared as a flag followed by its amount.
    ''' </summary>
    Public colPositions As List(Of CPositionInfo)
    Public fStockPrice As Single
    Public fPositionValueAtEntry As Single
    Public dStartDate As Date
    Public dEndDate As Date
    Public bDirty As Boolean
    Public fCommissionPerContract As Single
    Public bDrawFixedLoss As Boolean
    Public fFixedLoss As Single
    Public bDrawFixedProfit As Boolean
    Public fFixedProfit As Single
    Public bLabelPercGain As Boolean
    Public bLabelPoints As Boolean
    Public bLabelTotalGain As Boolean
End Structure

''' <exclude/> _
Public Structure TypeIVParams
    ''' <summary>
    ''' Holds the same eight fields as TypeIVParamsDouble in Single precision. Because Option Strict
    ''' is on, copying from the Double version needs an explicit narrowing conversion for each
    ''' field.
    ''' </summary>
    Public IVA As Single
    Public IVB As Single
    Public IVC As Single
    Public IVD As Single
    Public IVE As Single
    Public IVAvg As Single
    Public VolSum As Single
    Public OISum As Single
End Structure

''' <exclude/> _
Public Structure TypeIVParamsDouble
    Public IVA As Double
    Public IVB As Double
    Public IVC As Double
    Public IVD As Double
    Public IVE As Double
    Public IVAvg As Double
    Public VolSum As Double
    Public OISum As Double
End Structure
