' Declares shared COM-visible types that other components use to exchange data: an enum and a
' delegate for scrolling, two interfaces, and a set of value structures. Most types carry a fixed
' Guid attribute, so COM clients see the same type identity each time the assembly is registered.
' Several structures use MarshalAs to send their strings as BSTR and their Boolean fields at a set
' native size, which fixes how they cross the COM boundary. The interfaces often return data
' through ByRef structure and array parameters that the caller declares and the implementation
' fills. None of these types holds behaviour; all of it is contract.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

#Region "Enumerations"
''' <summary>
''' The values are set explicitly, so the numbers COM clients and any stored setting see stay 0 and
''' 1 even if the members are reordered.
''' </summary>
<Guid("9DACBFD4-2CB1-4461-AC0C-BFE90132A5BB")> Public Enum ScrollDirection
    Horizontal = 0
    Vertical = 1
End Enum
#End Region

#Region "Delegates"
''' <summary>
''' Follows the sender-plus-arguments event shape, so a handler receives the raising object as an
''' untyped Object and must cast it before using it.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
#End Region

#Region "Interfaces"
''' <summary>
''' Exposes both the outer window metrics and the Scale metrics as read-only Int32 values. The only
''' way to reposition or resize through this contract is MoveIt, which sets all four values in one
''' call; WindowState and WindowID are the only writable properties and are Int16.
''' </summary>
<Guid("5E2427DA-0642-4914-B4EF-6A1D6408A040")> Public Interface IWindowInfo
    ReadOnly Property Handle() As Int32
    ReadOnly Property Left() As Int32
    ReadOnly Property Top() As Int32
    ReadOnly Property Width() As Int32
    ReadOnly Property Height() As Int32
    ReadOnly Property ScaleLeft() As Int32
    ReadOnly Property ScaleTop() As Int32
    ReadOnly Property ScaleWidth() As Int32
    ReadOnly Property ScaleHeight() As Int32
    Sub MoveIt(ByVal nLeft As Int32, ByVal nTop As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32)
    Sub Refresh()
    Sub Close()
    Property WindowState() As Int16
    Property WindowID() As Int16
    ReadOnly Property IsFormClosed() As Boolean
End Interface

''' <summary>
''' GetAnalyzeSettings and FindSymbolEx return a Boolean alongside their data, which arrives in
''' ByRef arguments that the caller declares beforehand.
''' </summary>
<Guid("7BDA9094-E20C-4040-B9F7-9BA6722BF696")> Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Int16
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Int16, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Boolean
    ''' <summary>
    ''' NumPCS and PCByIndex work together to enumerate periodicity/compression entries. Loop nIndex
    ''' over the count and read each entry's periodicity, compression and two analyze flags from the
    ''' ByRef arguments.
    ''' </summary>
    ReadOnly Property NumPCS() As Int32
    Sub PCByIndex(ByVal nIndex As Int32, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Int16, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Int32, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetIndicatorColumns(ByRef asFields As String(), ByRef asSettings As String()) As Integer
    ''' <summary>
    ''' tSettings is ByRef in both Load and Save, so Load writes straight into the caller's variable
    ''' and the structure is not copied on either call.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
End Interface
#End Region

#Region "Structures"
''' <summary>
''' VariantBool marshals each flag as a 2-byte VARIANT_BOOL, where True is -1, as COM automation
''' expects; the name crosses as a BSTR.
''' </summary>
<Guid("730DDD87-B487-447B-B677-57B16F8409A2")> Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
End Structure

''' <summary>
''' This is the only structure here without a Guid. Its six Single fields are declared with Dim,
''' which inside a structure makes them Public.
''' </summary>
Public Structure TypeIVParams
    Dim IVA As Single
    Dim IVB As Single
    Dim IVC As Single
    Dim IVD As Single
    Dim IVE As Single
    Dim IVAvg As Single
End Structure

<Guid("EE1C201E-3A4E-4BC5-A44E-BA6D81B69703")> Public Structure TypePatternInfo
    Dim sPattern As String
    Dim sShortName As String
    Dim nDirection As enuPatternDirection
    Dim nStrength As enuPatternPower
    ''' <summary>
    ''' Date is a value type, so an unset record holds Date.MinValue rather than Nothing.
    ''' </summary>
    Dim dDate As Date
End Structure

<Guid("ED903B39-AF6E-4749-B88B-6707F2D519EC")> Public Structure TypeCCSymbol
    Dim dp As IOTDP
    Dim fnDate As System.DateTime
End Structure

''' <summary>
''' aoPositions is an array reference, so copying this structure shares one CPositionInfo array
''' between both copies. Replacing an element through one copy is seen through the other.
''' </summary>
<Guid("6F376613-32D4-4158-A9EA-EA270E48814E")> Public Structure TypeOptionCurvesInfo
    Dim aoPositions() As CPositionInfo
    Dim fStockPrice As Single
    Dim fPositionValueAtEntry As Single
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim bDirty As Boolean
    Dim fCommissionPerContract As Single
    Dim bDrawFixedLoss As Boolean
    Dim fFixedLoss As Single
    Dim bDrawFixedProfit As Boolean
    Dim fFixedProfit As Single
End Structure

<Guid("1B32E456-7E3F-486A-BB14-35B04B61F689")> Public Structure TypePoint
    Dim dX As Double
    Dim dY As Double
End Structure

''' <summary>
''' Carries a symbol's identity (symbol, country, exchange and type) plus a record number and three
''' payload fields of different types. One record layout therefore serves a Single, an Int32 or a
''' String value.
''' </summary>
<Guid("6EFEAFE6-8EB0-430B-8C88-763E2F7CB5A7")> Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nRecord As Int32
    Public fDataSingle As Single
    Public nDataInteger As Int32
    <MarshalAs(UnmanagedType.BStr)> Public sDataString As String
End Structure

<Guid("D71C6B8F-7CEE-4245-B5C7-EB7CCA03EF1E")> Public Structure TypeAnalyzeSettings
    Public bFixedMarketDate As Boolean
    Public dMarketDate As Date
    Public dStatsDate As Date
    Public bStatsAtLastBar As Boolean
    Public dLastOptimized As Date
    Public dBTEndDate As Date
    Public dBTRunDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
    Public dBTFixedStartDate As Date
    Public dBTFixedEndDate As Date
    Public nLenBT As Int32
    Public nLenFT As Int32
    Public bFloatingForwadTest As Boolean
    Public dFTFixedStartDate As Date
    Public dFTFixedEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date
    Public nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' tCommissions is a nested structure and is copied by value with its parent. asStrategies
    ''' below is an array reference, so two copies of these settings share one strategy array.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    Public asStrategies() As String
End Structure

''' <summary>
''' Every flag here is marked UnmanagedType.Bool (4-byte BOOL), whereas TypeStrategyRecord and
''' TypeOrderRec use 2-byte VARIANT_BOOL, so the two marshaling styles are not interchangeable.
''' </summary>
<Guid("D5DF41B0-A569-4DAF-B8CB-8BE346289247")> Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Int32
    Public nTopCharts As Int32
    Public nLoopBack As Int32
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
End Structure

''' <summary>
''' Holds four pairs of Int32 fields, each a TBO value with a signal index: signal entry, signal
''' exit, entry and exit.
''' </summary>
<Guid("AF0B4E36-BD3C-4B32-91B3-AB2E1C8B71AC")> Public Structure TypeOrderRec
    Public lSigEntryTBO As Int32
    Public lSigEntrySigIndex As Int32
    Public lSigExitTBO As Int32
    Public lSigExitSigIndex As Int32
    Public lEntryTBO As Int32
    Public lEntrySigIndex As Int32
    Public lExitTBO As Int32
    Public lExitSigIndex As Int32
    Public nEntryExecution As Int32
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure

''' <summary>
''' nNumValues is stored beside afValues rather than derived from it, so the structure itself does
''' not keep it equal to afValues.Length.
''' </summary>
<Guid("104FAC96-2215-4EF8-896C-9DB6DBD9E558")> Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Int32
    Public afValues() As Single
End Structure
#End Region
