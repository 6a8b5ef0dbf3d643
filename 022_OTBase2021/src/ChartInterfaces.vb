' Defines TypePoint, a plain pair of Double coordinates, and IWorld, the COM-visible contract for
' a world object. IWorld covers profile mode, analysis settings and state per periodicity and
' compression, real-time data groups, symbol lookup and symbol lists, configuration-database
' columns and group-trader settings. Most queries return several values at once through ByRef
' parameters, with a Boolean or Integer function result beside them. Callers must therefore pass
' variables or arrays that the implementation can fill.
Imports System.Runtime.InteropServices

#Region " Enumerations "

''' <summary>
''' As a structure, TypePoint is copied on assignment, so changing a copy's dX or dY leaves the
''' original untouched.
''' </summary>
<Guid("695E25EB-2E48-45B8-91C6-DAD7EAEE8BFF")> _
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure

#End Region

#Region "Interfaces"
''' <summary>
''' The Guid fixes the interface identity seen by COM clients; reordering members or changing
''' signatures alters the layout those clients were built against.
''' </summary>
<Guid("D2FD942C-DD97-444C-9406-E810B74E6E87")> _
Public Interface IWorld
    Property Name As String
    ReadOnly Property MinPeriodicity As enuPeriodicity
    ReadOnly Property MinCompression As Short
    ''' <summary>
    ''' Results land in the caller's tSettings through ByRef; the Boolean result is returned
    ''' alongside them.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, _
                                ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Hands back five values through ByRef parameters instead of a structure: periodicity,
    ''' compression and two analysis flags.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, _
                  ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    ''' <summary>
    ''' Besides the Boolean result, fills six ByRef outputs, from the base symbol through to the
    ''' symbol type, in one call.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, _
                                                          ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, _
                                                          ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, _
                  ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, _
                  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    'Indicator columns methods:
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, _
                                     ByVal nPosition As Integer, ByVal sSettings As String, _
                                     ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' Takes the same three scope flags as the add methods, bProfile, bGlobal and bEasyView, so
    ''' removal is addressed the same way as insertion.
    ''' </summary>
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' Fills two parallel ByRef arrays, field names and settings, and also returns an Integer.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    'System Columns methods:
    Function AddSystemColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, _
                                        ByVal nPosition As Integer, ByVal sSettings As String, _
                                        ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetSystemColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer

    'Group Traders settings interface methods.
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    ''' <summary>
    ''' Uses the same bETF flag and TypeGroupTraderSettings structure as LoadGroupTraderSettings, so
    ''' saving and loading share one layout.
    ''' </summary>
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean
    ''' <summary>
    ''' A parameterised read-only property: the last bar date is looked up per periodicity and
    ''' compression pair.
    ''' </summary>
    ReadOnly Property DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
End Interface

#End Region
