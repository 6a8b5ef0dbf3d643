' A module that takes a parent handle and a settings flag at Initialize. It then shows its UI for,
' or analyzes, one symbol given as symbol, country, exchange and type.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("30659A2D-0A87-43B3-9FFA-669A504F74AA")> Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
