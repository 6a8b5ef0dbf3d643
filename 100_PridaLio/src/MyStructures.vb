' Declares value-type records shared across the program, most carrying a Guid and several using
' MarshalAs so their string and Boolean fields marshal in a fixed form. Option Strict Off lets
' assignments into these fields narrow implicitly, for example a Double into a Single field,
' without a cast.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("33B64399-1276-4810-A4AD-DB38B624CFDB")> _
Public Structure TypeCCSymbol
    ''' <summary>
    ''' dp is an interface reference, so copying the structure copies the reference, not the object.
    ''' </summary>
    Public dp As IOTDP
    Public fnDate As Date
End Structure

<Guid("7457DB86-0746-4637-9E74-CFFE852F7350")>
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' BStr marshals each string as a COM BSTR.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    ''' <summary>
    ''' UnmanagedType.Bool marshals as a 4-byte BOOL, unlike the 2-byte VariantBool used in
    ''' TypeOrderRec, so the two encodings are not interchangeable in unmanaged layouts.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' The I4 fields are plain 32-bit integers, with the width stated explicitly by the attribute.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure

<Guid("6E55FB9E-FBEC-4F42-86F7-B84F0145A12E")> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
End Structure

<Guid("DD1BFD70-6D10-428B-9050-275DA79C5174")> _
Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nRecord As Integer
    Public fDataSingle As Single
    Public nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Public sDataString As String
End Structure

<Guid("18CAF627-6555-44DD-BE55-A0633C1B1670")> _
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure

<Guid("61FA0359-036D-4440-AD74-4E70ACDDDB70")> _
Public Structure TypeOrderRec
    Public lSigEntryRec As Integer
    Public lSigEntryTBO As Integer
    Public nSigEntryMask As Integer
    Public lSigEntrySigIndex As Integer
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
    ''' VariantBool marshals True as -1 in a 2-byte VARIANT_BOOL.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure

<Guid("CB3C067C-F86B-414B-A6BC-1B77CD589038")> _
Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    ''' <summary>
    ''' afValues is an array, so copying a TypeResult copies the reference and both copies share one
    ''' array; nNumValues is a separate field the structure does not keep in step with the array
    ''' length.
    ''' </summary>
    Public afValues() As Single
End Structure

''' <summary>
''' TypeIVParams and TypeIVParamsDouble hold the same eight fields as Single and Double; moving
''' values from the Double form into the Single one keeps only about seven significant digits.
''' </summary>
Public Structure TypeIVParams
    Public IVA As Single
    Public IVB As Single
    Public IVC As Single
    Public IVD As Single
    Public IVE As Single
    Public IVAvg As Single
    Public VolSum As Single
    Public OISum As Single
End Structure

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

<Guid("772FF7F8-F677-4181-BF35-C89022536FE9")>
Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' colPositions is a List reference, so copies of this structure share the same list, and it is
    ''' Nothing until assigned.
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

<Guid("8111C6F3-972C-4BC7-9E5D-5A35C15594D1")> _
Public Structure TypePlotTemplate
    ''' <summary>
    ''' oPlottable is an interface reference held alongside sProgID; the structure does not tie one
    ''' to the other.
    ''' </summary>
    Public nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Public sProgID As String
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone
End Structure
