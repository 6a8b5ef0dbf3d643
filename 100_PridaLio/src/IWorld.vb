' Declares profile-level services: analysis settings per trade period, real-time data groups, the
' periodicity and compression pairs a profile analyzes, symbol lookup and symbol lists, indicator
' columns in the config database, and group-trader settings. The list getters return a count and
' fill a ByRef array rather than returning the array.
Imports System.Runtime.InteropServices
<Guid("F320B237-9416-41CC-A5C1-7539FD5CFD71")>
Public Interface IWorld

#Region " Properties "
    Property Name() As String

    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
#End Region

#Region " Methods "

    ''' <summary>
    ''' Fills the caller's ByRef TypeAnalyzeSettings and returns a Boolean; the minimum periodicity
    ''' and compression are passed explicitly even though the interface also exposes MinPeriodicity
    ''' and MinCompression.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean

    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData

    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode

    ReadOnly Property IsEODProfile() As Boolean

    ReadOnly Property IsRTProfile() As Boolean

    ReadOnly Property IsTestProfile() As Boolean

    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ReadOnly Property NumPCS() As Integer

    ''' <summary>
    ''' Pairs with NumPCS: each index yields one periodicity and compression pair and its two
    ''' analyze flags through ByRef arguments.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)

    Sub Transform()

    Sub UpdateWorld(ByVal bForced As Boolean)

    Sub UpdatePlots()

    ''' <summary>
    ''' Returns the symbol's details through six ByRef outputs alongside the Boolean result.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean

    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean

    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean

    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer

    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer

    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer

    ''' <summary>
    ''' Load and Save both take the settings structure ByRef, and bETF selects which stored set each
    ''' call works on.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer

    Function IsSymbolsListEditable() As Boolean

    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer

    Sub ChartGroup(ByVal sGroup As String)

    Sub SaveNTBPeriodsSettings()
#End Region

End Interface
