' Declares a pluggable module's entry points: Initialize with a parent handle and a
' settings-loading flag, ShowUI, Analyze an instrument with an optional data reload,
' SetNumBarsDisplayed, and Dispose.
Imports System
Imports System.Runtime.InteropServices

<Guid("7F288C76-BFCC-4BB4-AC16-82C0BD06971A")>
Public Interface IPairTraderModuleBase
#Region " Methods "
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()

    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
#End Region
End Interface
