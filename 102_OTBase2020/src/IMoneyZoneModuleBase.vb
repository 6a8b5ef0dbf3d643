' Module contract with initialization from a parent handle and a load-settings flag, per-symbol UI
' and analysis, and an optional data reload.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("DE9CBC04-4C47-45E3-9A03-256C757E60D7")>
Public Interface IMoneyZoneModuleBase

#Region "Methods"

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Dispose is an ordinary method here and not IDisposable, so a Using block cannot call it.
    ''' </summary>
    Sub Dispose()

    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

#End Region


End Interface
