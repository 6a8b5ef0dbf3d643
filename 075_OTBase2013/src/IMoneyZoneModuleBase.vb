' Contract for a pluggable module: Initialize it with a parent window handle, then show its UI or
' run Analyze for a symbol identified by four keys, then Dispose it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("95A4A483-C271-4BCF-B0FB-AC5AC9451A4D")> _
Public Interface IMoneyZoneModuleBase
	
	''' <summary>
	''' The parent handle is an Integer, 32 bits wide.
	''' </summary>
	Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
	Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
	
End Interface
