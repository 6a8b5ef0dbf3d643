' Module contract: Initialize with a parent handle and a load-settings flag, then ShowUI or
' Analyze per symbol key, then Dispose.
Imports System.Runtime.InteropServices

<Guid("264B8E6F-A5FD-420E-B243-AAC2182AC6FA")> _
Public Interface IMoneyZoneModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
