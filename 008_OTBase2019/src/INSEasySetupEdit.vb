' Defines easy setups as named lists of columns, each with an ordinal and a timeframe, that pick a
' color for one bar record. The manager loads, saves, compiles and edits setups, and maps colors
' to indices and back. It also encodes timeframes and turns setup data strings into draw and
' tooltip information.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("86286E02-34FC-4926-9DC3-73CE6FC9ECB9")> _
Public Interface IEasySetup
    ReadOnly Property Name() As String
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
End Interface

<Guid("D1E2E3DD-55DB-4036-977B-A0E8F08C0216")> _
Public Interface IEasySetupColumn
    Property Ordinal() As Integer
    Property Timeframe() As Integer
    ''' <summary>
    ''' Returns a Boolean and writes the triggered rule and color index to ByRef Integers for record
    ''' nRec of a COTDPBase.
    ''' </summary>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean
End Interface

<Guid("3BD3388C-CD3F-4BBA-BED9-E1559EF3A859")> _
Public Interface IEasySetupManager
    Property DefaultSetup() As String
    Property GlobalDefaultSetup() As String
    Property UseDefaultSetupWhenNoSignal() As Boolean
    ReadOnly Property NumSquaresDefined() As Integer
    ReadOnly Property Setups() As IList(Of IEasySetup)
    ''' <summary>
    ''' Default indexer by name, so oManager(sName) reads as oManager.Setup(sName); TryGetSetup is
    ''' the Boolean-returning form.
    ''' </summary>
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup
    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    Sub Dispose()
    Function Edit() As Boolean
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    ''' <summary>
    ''' GetColorIndex maps a color to an index, and GetColor and GetColorGDI map an index back, each
    ''' to its own Integer form.
    ''' </summary>
    Function GetColorIndex(ByVal nColor As Integer) As Integer
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean
    ''' <summary>
    ''' Returns an Integer next to two ByRef arrays: colors and a current-timeframe flag per entry.
    ''' </summary>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                             ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
    ''' <summary>
    ''' Takes the same timeframe and data string as ExtractDrawInfo plus a sub-column index, and
    ''' returns the text as a String.
    ''' </summary>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                                ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String
End Interface
