' Initialize receives an Integer parent handle and a load-settings flag; ShowUI and Analyze then
' work on one symbol given by symbol, country, exchange and type.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("EE6CEC5B-3D8F-49DF-8768-C0E4D7F17059")> _
Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	''' <summary>
	''' Dispose is declared directly rather than inherited from IDisposable, so Using cannot be
	''' applied to this interface type.
	''' </summary>
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
