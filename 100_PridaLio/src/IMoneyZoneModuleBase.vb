' Pluggable module: Initialize with a parent handle and a load-settings flag, then show its UI
' for, or analyze, one security given by symbol, country, exchange and type.
Imports System.Runtime.InteropServices

<GuidAttribute("C429D8E7-0BA5-49FB-9A3B-5CC36348D523")> _
Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
