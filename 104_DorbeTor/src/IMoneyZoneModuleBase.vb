' Fixed-GUID contract for a pluggable module. Initialize takes a parent handle and a load-settings
' flag. ShowUI and Analyze both identify an instrument by symbol, country, exchange and symbol
' type.
Imports System.Runtime.InteropServices

<Guid("D3AFABC2-F2CD-4409-BB4A-8533DC812F2E")> _
Public Interface IMoneyZoneModuleBase

  Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

  Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

  Sub Dispose()

  Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
