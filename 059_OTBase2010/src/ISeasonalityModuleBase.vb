' Declares a module initialized with a parent handle, shown and run against a symbol identity, and
' disposed by a plain Dispose method rather than IDisposable, so a Using block will not call it.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("A48047C5-01D1-4F33-A10B-FDFDF723D997")>
Public Interface ISeasonalityModuleBase

    Sub Initialize(nParentHandle As Integer, bLoadSettings As Boolean)
    Sub ShowUI(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, bReloadData As Boolean)

    Property MarketRelative As Boolean
    Property ReferenceSymbol As String
End Interface
