' Defines a module initialized with a parent handle and a load-settings flag that shows its UI or
' analyzes a symbol, and declares Dispose itself instead of inheriting IDisposable.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("0F1947A1-0395-46DA-B5DC-0475FB6631AF")> _
Public Interface IMoneyZoneModuleBase
	Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
	Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
