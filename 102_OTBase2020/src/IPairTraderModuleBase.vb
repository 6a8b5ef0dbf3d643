' Declares a pair-trader module's lifecycle: Initialize with a parent handle and settings flag,
' then ShowUI, Analyze, SetNumBarsDisplayed and Dispose. Dispose is a plain Sub rather than
' IDisposable.
Imports System.Runtime.InteropServices

<Guid("61233298-E881-4B39-9CDB-46C5D6A2665D")>
Public Interface IPairTraderModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

End Interface
