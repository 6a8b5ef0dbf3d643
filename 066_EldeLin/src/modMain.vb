''' <summary>
''' Process-wide state the library shares: the mouse service frmBase registers forms with, the debug
''' and automated-testing switches, an internet timeout, process status, the data server and voting
''' engine, and two delegates through which plottables are created and their strategy blocks loaded.
''' </summary>
Public Module modMain
    Public goMouse As INSMouse
    Public gbDebug As Boolean
    Public gbAutoTesting As Boolean
    Public gnInternetTimeOut As Integer
    Public goProcess As IOTProcessStatus

    ' Creates a plottable and increments reference count
    Public Delegate Function DelegateCreatePlottable(ByVal sProgId As String) As CPlottableBase
    Public gdelCreatePlottable As DelegateCreatePlottable

    ' Loads the plottable strategy block
    Public Delegate Function DelegateLoadPlottableStrategyBlock(ByVal oPlottable As CPlottableBase) As CPlottableBase
    Public gdelLoadPlottableStrategyBlock As DelegateLoadPlottableStrategyBlock

    Public goIDataServer As IDataServer
    Public goIVotingEngineLib As IVotingEngineLib

    Friend Const PROJECT_NAME As String = "Base Class Library"
    Friend Const PROJECT_NAME_SHORT As String = "Base"
    Friend Const PROJECT_NAMESPACE As String = "EldeLin"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "U:\VB60\Dlls\VTBase.pfx"

End Module
