' Defines a module lifecycle: Initialize takes a parent handle and a settings flag, and the other
' members show the UI, analyze a symbol by its four key fields, set the bar count shown and
' dispose.
Imports System.Runtime.InteropServices

<Guid("20853a5c-335e-4023-aafb-13388e03836b")> _
Public Interface IPairTraderModuleBase
    ' Methods
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface
