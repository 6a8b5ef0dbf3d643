Imports System.Runtime.InteropServices

''' <summary>
''' Dispose is declared here directly rather than inherited from IDisposable, so a Using block
''' will not call it.
''' </summary>
<GuidAttribute("2FD594D4-C185-46DB-95C2-BE01368BBA2B")> _
Public Interface IMoneyZoneModuleBase

    ' Methods for loading & disposing module
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean) 'parent handle is pointer to module's parent
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()

    ' Support for module calculation (should be called once DP is populated or when
    ' a new bar arrives)
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
