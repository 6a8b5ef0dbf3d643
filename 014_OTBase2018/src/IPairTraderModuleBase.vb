' Declares a module that is initialized against a parent handle, shows a UI, analyzes one symbol
' and is released through its own Dispose method rather than IDisposable.
Imports System.Runtime.InteropServices

<Guid("BD8F8205-01A0-4FFC-A541-89BEA4436D09")> Public Interface IPairTraderModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
            'Reloads and resets data
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface
