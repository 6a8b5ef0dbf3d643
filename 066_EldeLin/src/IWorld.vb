' Contract for the program-wide context that analysis code queries. It covers profile mode, the
' minimum periodicity and compression, analyze settings per period, real-time data groups, symbol
' lookups and lists, indicator columns in the config database, and group trader settings. Many
' methods report success or a count in the return value and fill ByRef parameters or arrays.
' Callers therefore pass in variables for the results.
Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel

<Guid("A27BD9B1-A993-4F65-B6B0-CE89BFCE367F")> _
Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
    ''' <summary>
    ''' Fills tSettings by reference and returns a Boolean. The minimum periodicity and compression
    ''' are passed in here, separate from the MinPeriodicity and MinCompression properties.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' NumPCS and PCByIndex work as a pair. Loop an index against NumPCS and read each periodicity
    ''' and compression pair, with its two analyze flags, through the ByRef outputs.
    ''' </summary>
    ReadOnly Property NumPCS() As Integer
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()

    ''' <summary>
    ''' Returns a Boolean and fills each descriptive field of the symbol through a ByRef output.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' Returns an Integer and fills both string arrays. The arrays are ByRef, so the callee can
    ''' replace or resize them.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer


    ''' <summary>
    ''' These symbol-list functions return an Integer and fill the ByRef tSymbol array.
    ''' </summary>
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer

    ''' <summary>
    ''' Load and Save both take the settings ByRef, and bETF picks which settings set is used.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer


    Sub ChartGroup(ByVal sGroup As String)

    Sub SaveNTBPeriodsSettings()
End Interface
