' Entry points a host calls on an analysis module: Initialize with a parent handle and a
' load-settings flag, then ShowUI, Analyze for one instrument and SetNumBarsDisplayed, with
' Dispose declared as a plain method.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("A97B35FC-9724-4386-B400-1D5FC4AF2921")> _
Public Interface IPairTraderModuleBase

    ' Module initialization
    Sub Initialize(ByVal nParentHandle As Int32, ByVal bLoadSettings As Boolean)

    ' UI function
    Sub ShowUI()

    Sub Dispose()

    ' Analyze symbol
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, _
                ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                ByVal bReloadData As Boolean)

    Sub SetNumBarsDisplayed(ByVal nNumBars As Int32)

End Interface
