Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("946A09A0-8EC1-4AAF-85B1-EEF20489A219")>
Public Interface IEasySetupManager

    Property DefaultSetup() As String

    'These properties are not to be saved in the registry
    Property GlobalDefaultSetup() As String

    Property UseDefaultSetupWhenNoSignal() As Boolean

    ReadOnly Property NumSquaresDefined() As Integer

    'Collection of named setups
    ReadOnly Property Setups() As IList(Of IEasySetup)

    ''' <summary>
    ''' This default property lets manager(name) return a setup. TryGetSetup reports through its
    ''' result whether the name was found.
    ''' </summary>
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

    Sub Load(ByVal sPath As String)

    Sub Save()

    Sub Compile()

    ''' <summary>
    ''' This is declared as a plain Sub and not through IDisposable, so a Using block cannot
    ''' call it.
    ''' </summary>
    Sub Dispose()

    Function Edit() As Boolean

    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    ''' <summary>
    ''' CodeTimeframe turns a periodicity and compression into a String. DecodeTimeframe takes
    ''' such a String back and reports through its result whether it succeeded.
    ''' </summary>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    'Returns the index of a color inside the class
    Function GetColorIndex(ByVal nColor As Integer) As Integer

    ''' <summary>
    ''' GetColor and GetColorGDI take the same index but are separate functions, so their
    ''' results need not be equal.
    ''' </summary>
    Function GetColor(ByVal nColorIndex As Integer) As Integer

    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    'Returns rule formula or signal information, for a given column of a given setup.
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    'Extracts draw trace information of the specified setup in a format that can be passed to ExtractTimeframeTooltip
    'Separator is a double Pipe
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String,
                             ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer

    'Extracts tooltip information of the specified setup in a format that can be passed to ExtractSignalTooltip
    'Separator is a double Pipe
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String,
                                ByVal nSubColIndex As Integer) As String

End Interface
