' Declares records and enums for strategy systems: a throttled trade, a strategy catalogue entry,
' backtest statistics, commission settings and a large analysis settings record, plus small enums
' for bad tick filters, baskets, analyzed strategies, box styles and bar positions.
' TypeAnalyzeSettings embeds TypeTradeCommissions, which uses enuCalculationMethod. It also holds
' an enuAnalyzedStrategies field. The Boolean fields carry different marshaling attributes across
' these records, so each field's attribute decides its unmanaged form.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "TypeThrottleTrade"
''' <summary>
''' Sequential layout keeps the fields in declared order when the record is marshaled.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("E8CF1F43-DAA7-4491-9DBD-6E6F0F79B48D")> Public Structure TypeThrottleTrade
    Dim sBroker As String
    Dim sAccount As String
    Dim oSymbol As tSymbol
    Dim nPeriodicity As enuPeriodicity
    Dim nCompression As Short
    Dim sThrottleID As String
    Dim nQuantity As Integer
    Dim dLastPrice As Double
    Dim bLong As Boolean
    Dim dChokeStop As Double
    Dim dChokeUpdate As Date
    Dim dFundsNeeded As Double
    Dim dMargin As Double
    Dim bTrade As Boolean
    Dim sTradePlan As String
    Dim bOption As Boolean
End Structure
#End Region

#Region "TypeStrategyRecord"
<Guid("7FA26E2E-DEAE-496C-8927-FE5EEA7582DF")> Public Structure TypeStrategyRecord
    ''' <summary>
    ''' Every flag in this record is a 2-byte VARIANT_BOOL with True stored as -1, and every string
    ''' is a BSTR. These are the COM Automation forms.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sType As String ' None specified as of BugFix 335.
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean ' not currently used
    <MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean ' System valid for optimization
    <MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean ' System Dynamically optimized.
    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bRunOnServer As Boolean
    <MarshalAs(UnmanagedType.BStr)> Dim sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Dim sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Dim sTimeframe As String
    <MarshalAs(UnmanagedType.BStr)> Dim sNotes As String
End Structure
#End Region

#Region "TypeSysStats"
<StructLayout(LayoutKind.Sequential), Guid("7F4BCBCC-F8EE-4231-88F1-7E9E5DC0A837")> Public Structure TypeSysStats
    ''' <summary>
    ''' This array reference is Nothing until allocated and is shared between copies of the record.
    ''' A copy that changes an element therefore changes the original's element too.
    ''' </summary>
    Dim resParm() As Single ' array of parameter values
    Dim nl As Integer ' number of long trades
    Dim pl As Integer ' number of profitable long trades
    Dim lpp As Single ' long profit per trade
    Dim ns As Integer ' number of short trades
    Dim ps As Integer ' number of profitable short trades
    Dim spp As Single ' short profit per trade
    Dim fNet As Single ' total net profit
    Dim fAPR As Single
    Dim nDaysInMarket As Integer
    Dim fAvgPerTrade As Single
    ''' <summary>
    ''' nHitRate is a Short while nSigRate is a Single, so only nSigRate can hold a fractional
    ''' value.
    ''' </summary>
    Dim nHitRate As Short
    Dim nSigRate As Single
    Dim dBTEndDate As Date
End Structure
#End Region

#Region "TypeTradeCommissions"
<Guid("89861B7B-8496-4FFA-9336-D4E723C90059")> Public Structure TypeTradeCommissions
    ''' <summary>
    ''' Zero-initialized, this field reads as enuCalculationMethodNet. A new TypeTradeCommissions
    ''' therefore starts on the net method until it is set to enuCalculationMethodPercent.
    ''' </summary>
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure
#End Region

#Region "enuCalculationMethod"
<Guid("C76D33ED-A484-4714-AED6-EA6B5614FC76")> Public Enum enuCalculationMethod
    enuCalculationMethodNet = 0
    enuCalculationMethodPercent = 1
End Enum
#End Region

#Region "TypeAnalyzeSettings"
<Guid("BCA7B1AB-E019-4A82-984A-5B46CFC99446")> Public Structure TypeAnalyzeSettings
    Dim bFixedMarketDate As Boolean
    Dim dMarketDate As Date
    Dim dStatsDate As Date
    Dim bStatsAtLastBar As Boolean
    Dim dLastOptimized As Date
    Dim dBTEndDate As Date
    Dim dBTRunDate As Date
    ''' <summary>
    ''' UnmanagedType.Bool marks this flag, and the others with the same attribute, as a 4-byte
    ''' Win32 BOOL.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Dim bFloatingBacktest As Boolean
    Dim dBTFixedStartDate As Date
    Dim dBTFixedEndDate As Date
    Dim nLenBT As Integer
    Dim nLenFT As Integer
    Dim bFloatingForwadTest As Boolean
    Dim dFTFixedStartDate As Date
    Dim dFTFixedEndDate As Date
    Dim dFTStartDate As Date
    Dim dFTEndDate As Date
    Dim nUpdatePeriodicity As enuPeriodicity
    Dim nUpdateCompression As Short
    Dim nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' This field is embedded by value, so copying the settings copies the commissions too.
    ''' asStrategies, colDynamicScansSymbols and oParentWindow are different: their references are
    ''' shared between copies.
    ''' </summary>
    Dim tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Dim bAnalyzeFormingBars As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bAnalyzePriorBarCompletion As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bFullRun As Boolean
    Dim dSymBTStartDate As Date
    Dim dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Dim bOptimizeAsNeeded As Boolean
    ''' <summary>
    ''' A zero default here is enuAnalyzedStrategies.enuNone.
    ''' </summary>
    Dim nAnalyzedStrategies As enuAnalyzedStrategies
    Dim asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Dim bDynamicBacktest As Boolean
    Dim nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Dim bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bDSSEnabled As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bDynamicScans As Boolean
    <MarshalAs(UnmanagedType.BStr)> Dim sDynamicScansList As String
    Dim colDynamicScansSymbols As Object
    Dim nSecondsPriorBarCompletion As Integer
    Dim nFormingBarsEODFrequency As Integer
    Dim nFormingBarsIntradayFrequency As Integer
    Dim oParentWindow As Object 'BugFix 1.318
    Dim GAMaxTotalIterations As Integer
End Structure
#End Region

#Region "enuBadTicksFilter"
<Guid("91FF112F-4DC0-4C7E-ABBE-28FBDED56C28")> Public Enum enuBadTicksFilter
    ''' <summary>
    ''' This enuNone equals 1, while enuAnalyzedStrategies.enuNone equals 0. Qualify both by enum
    ''' name, because the two are not interchangeable. Starting at 1 also leaves 0 without a name in
    ''' this enum.
    ''' </summary>
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum
#End Region

#Region "enuBasketType"
<Guid("26ACF82A-C541-4A43-B77B-637E3B4A4CBE")> Public Enum enuBasketType
    ''' <summary>
    ''' Numbering starts at 1, so a zero-initialized field of this type matches no named member.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual = 2
End Enum
#End Region

#Region "enuAnalyzedStrategies"
<Guid("4EDDF1BA-E9BE-40DE-9575-7478F757A7B8")> Public Enum enuAnalyzedStrategies
    enuNone = 0
    enuAll = 1
    enuSpecified = 2
End Enum
#End Region

#Region "enuBoxStyle"
<Guid("39CD9C20-74BC-46A3-9306-9FD5899F16CB")> Public Enum enuBoxStyle
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    ''' <summary>
    ''' enuBoxStyleBoth is 3, which numerically equals enuBoxStyleSimple Or enuBoxStyleX (1 Or 2).
    ''' </summary>
    enuBoxStyleBoth = 3
End Enum
#End Region

#Region "enuBarPos"
<Guid("949DB0BB-E35F-41B3-88B9-7DBDC041CDF5")> Public Enum enuBarPos
    ''' <summary>
    ''' The values run 0 to 2, so an unset field of this type reads as enuBarPosLeft.
    ''' </summary>
    enuBarPosLeft = 0
    enuBarPosMiddle = 1
    enuBarPosRight = 2
End Enum
#End Region
