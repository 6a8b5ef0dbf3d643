' Declares an editor module's lifecycle: Initialize with a parent window handle and a flag to load
' settings, then ShowUI or Analyze per symbol, with Dispose as a plain member rather than through
' IDisposable.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

''' <summary>
''' Editor interface needed by OTBase
''' </summary>
<Guid("F6A0ED5B-1E5A-4BD9-A26E-6D1B414E4D80")> Public Interface IMoneyZoneModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
