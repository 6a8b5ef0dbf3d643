' Contract for a module placed under a parent window handle, then analyzed and shown for a symbol
' identified by symbol, country, exchange and type. Its Dispose is a plain member because the
' interface does not inherit IDisposable, so Using blocks cannot take it.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<Guid("A57500A0-4BBF-48af-859C-96636D108448")> _
Public Interface IMoneyZoneModuleBase

    'Initialize the module
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    'Analyze the module
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    'Show the UI 
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    'Dispose of module
    Overloads Sub Dispose()

End Interface
