' Declares a module that is initialised with a parent handle and then shows UI for, or analyses,
' one symbol. Dispose is declared directly rather than through IDisposable, so a Using block
' cannot manage it.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("183314B5-220E-40C9-9AB1-BAFB938E75E9")> _
Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
