' Declares setups made of numbered columns and the manager that loads, saves, compiles and edits
' them. The manager finds setups by name through a default indexer, TryGetSetup or the Setups
' list. A setup finds a column by ordinal, and a column reports a triggered rule and a color index
' for one record. The manager also converts colors through GetColorIndex, GetColor and
' GetColorGDI, and timeframe strings through CodeTimeframe and DecodeTimeframe.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports COPPlugins
Imports OpenTick

<Guid("8FE6E4FF-3284-4275-B4D6-6B6DBE43ED8C")> _
Public Interface IEasySetupManager

    Property DefaultSetup() As String
    Property UseDefaultSetupWhenNoSignal() As Boolean

    ReadOnly Property NumSquaresDefined() As Integer

    ReadOnly Property Setups() As IList(Of IEasySetup)
    ''' <summary>
    ''' As the default property, manager("name") returns the IEasySetup for that name without naming
    ''' the property.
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
    Function GetColorIndex(ByVal nColor As Integer) As Integer
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    ''' <summary>
    ''' anColors and abCurrentTimeframe are ByRef, so the implementer can allocate or resize them;
    ''' the Integer result comes back separately.
    ''' </summary>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer

    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

    
End Interface

<Guid("935A1C5B-8984-46A0-9310-6A829640B4C5")> _
Public Interface IEasySetup

    ReadOnly Property Name() As String
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface

<Guid("0C0CCA15-703F-41CF-9AE0-324A32283683")> _
Public Interface IEasySetupColumn

    Property Ordinal() As Integer
    Property Timeframe() As Integer

    ''' <summary>
    ''' Takes a COTDPBase rather than the CNSDPBase used elsewhere in these interfaces, plus a
    ''' record number. Both the triggered rule and the color index come back ByRef, beside the
    ''' Boolean result.
    ''' </summary>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
