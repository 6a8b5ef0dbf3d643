' Entry points a host calls on a seasonality module: Initialize with a parent handle and a
' load-settings flag, ShowUI and Analyze for one instrument, Dispose as a plain method, and the
' MarketRelative and ReferenceSymbol settings.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("955A1997-2DDA-4474-B2FB-BFB37DDFAD1D")> _
Public Interface ISeasonalityModuleBase

    ' Module initialization
    Sub Initialize(ByVal nParentHandle As Int32, ByVal bLoadSettings As Boolean)

    ' UI function
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, _
               ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub Dispose()

    ' Analyze symbol
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, _
                ByVal bReloadData As Boolean)

    ' Seasonality specific property
    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String

End Interface
