' Declares the COM contract for the world object that holds a profile's symbols, analysis
' timeframes and configuration columns. Callers walk the analyzed timeframes with NumPCS and
' PCByIndex, test one timeframe with PCAnalyzed, and fetch analysis settings into a
' TypeAnalyzeSettings passed by reference. Symbol lists come back through ByRef tSymbol arrays,
' with the count as the return value. Indicator and system columns are added to, removed from and
' read back from a configuration database, and the profile can be chosen as EOD, RT or test.
Imports System.Runtime.InteropServices

<Guid("A3418789-3C07-46C6-930F-20B776F3BFF4")>
Public Interface IWorld
    Property Name() As String

    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short

    ''' <summary>
    ''' Settings come back through the ByRef TypeAnalyzeSettings. The minimum periodicity and
    ''' compression are passed in alongside the trade period object.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean


    ''' <summary>
    ''' Returns the IOTRTData of a named group. GroupExists tests a group name as a Boolean.
    ''' </summary>
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData


    Function GroupExists(ByVal sGroup As String) As Boolean

    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean

    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Reads one timeframe entry by index, pairing with NumPCS. Periodicity, compression and the
    ''' strategy and pattern analysis flags all come back through ByRef arguments.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)

    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    ''' <summary>
    ''' Returns a Boolean and passes base symbol, name, country, exchange, group and symbol type
    ''' back by reference.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String,
                        ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean


    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Overloads Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer,
                                ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean

    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean

    ''' <summary>
    ''' Returns a count and fills two ByRef string arrays, one of fields and one of settings.
    ''' GetSystemColumns uses the same shape.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer

    Function AddSystemColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetSystemColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer


    ''' <summary>
    ''' GetProfileSymbols, GetProfileListSymbols, GetAllSymbols and GetMySymbols all return an
    ''' Integer count and fill a ByRef tSymbol array.
    ''' </summary>
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer

    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer

    ''' <summary>
    ''' Load and Save use the same ByRef TypeGroupTraderSettings, each selected by the same bETF
    ''' flag.
    ''' </summary>
    Overloads Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Overloads Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)


    ' If more than MaxSymbolsPerProfile symbols, return GetMaxSymbolsPerProfile symbols, no more.
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean

    ' for users
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer

    ' if put here, need to define a subclass to refresh world, profile and all chartwindow of the subclass.
    Sub ChartGroup(ByVal sGroup As String)

    Sub SaveNTBPeriodsSettings()

    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty As Boolean
    ''' <summary>
    ''' A parameterized property, indexed by periodicity and compression, that returns a Date.
    ''' </summary>
    ReadOnly Property DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

End Interface
