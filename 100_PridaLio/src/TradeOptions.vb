' Declares plain public value types that carry records for strategies, symbols, backtest
' statistics, throttled trades, commissions and chart scales, with no methods or shared state.
' Each structure carries a Guid attribute, and the record types mark their fields with MarshalAs
' so they keep a fixed COM layout when passed across interop.
Imports System.Runtime.InteropServices

<Guid("F5412679-F3A7-484A-9796-8E82DF15156E")> _
Public Structure TypeStrategyRecord
    ''' <summary>
    ''' BStr makes each String cross to COM as a length-prefixed BSTR rather than a plain character
    ''' pointer.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sType As String
    ''' <summary>
    ''' VariantBool marshals these Booleans as 2-byte VARIANT_BOOL values, so True arrives as -1 and
    ''' False as 0.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Public sTimeframe As String
End Structure

<Guid("33BA9CA8-12A8-4842-8A12-AD21CC164BCB")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    ''' <summary>
    ''' Non-string fields here carry no MarshalAs and use default interop marshaling for their type.
    ''' </summary>
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure

<Guid("207E3830-6479-43AD-952D-472EFA68843E")> _
Public Structure TypeSysStats
    ''' <summary>
    ''' This is an array reference, so a new TypeSysStats holds Nothing here until a caller
    ''' allocates it, and copying the structure shares the same array.
    ''' </summary>
    Public resParm() As Single
    Public nl As Integer
    Public pl As Integer
    Public lpp As Single
    Public ns As Integer
    Public ps As Integer
    Public spp As Single
    Public fNet As Single
    Public fAPR As Single
    Public nDaysInMarket As Integer
    Public fAvgPerTrade As Single
    Public nHitRate As Short
    Public nSigRate As Single
    Public dBTEndDate As Date
End Structure

<Guid("1A55F8D3-41EB-48BE-AA17-04BE161F044E")> _
Public Structure TypeThrottleTrade
    ''' <summary>
    ''' This structure has no MarshalAs attributes, so its String and Boolean fields get default
    ''' marshaling, unlike the records above.
    ''' </summary>
    Public sBroker As String
    Public sAccount As String
    Public oSymbol As tSymbol
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sThrottleID As String
    Public nQuantity As Integer
    Public dLastPrice As Double
    Public bLong As Boolean
    Public dChokeStop As Double
    Public dChokeUpdate As Date
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean
End Structure

<Guid("0663CF72-E309-4AE7-B54D-C17D003A2D6E")> _
Public Structure TypeTradeCommissions
    ''' <summary>
    ''' A default-initialized TypeTradeCommissions holds 0 here, which is enuCalculationMethodNet.
    ''' </summary>
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure

<Guid("855E3EC4-A97E-4127-BC46-0153AF9EB308")> _
Public Structure TypeUserScale
    Public tDevScale As tScale
    Public tUserScale As tScale
    Public bUsed As Boolean
    Public bLogScale As Boolean
    Public nChartZone As enuPCDChartZone
    Public bUseThisScale As Boolean
End Structure
