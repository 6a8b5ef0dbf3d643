' Declares a pair trading module that is initialized with a parent handle and a settings-load
' flag, then analyzes a symbol, optionally reloading its data.
Imports System.Runtime.InteropServices

<Guid("5ABBD737-A43D-4C39-B906-8E0C579BABFD")> _
Public Interface IPairTraderModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

End Interface
