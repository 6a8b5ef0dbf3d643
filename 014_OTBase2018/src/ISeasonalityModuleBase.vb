' Declares a seasonality module that takes an Integer parent handle in Initialize and loads its
' settings. It then either shows its UI or analyzes one symbol, identified by symbol, country,
' exchange and type.
Imports System.Runtime.InteropServices

<Guid("D7A0B0A2-5688-4157-B455-57ED8C1D4920")> _
Public Interface ISeasonalityModuleBase

    ' Description: Defines the interface for the SeasonalityModule

    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()

    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String
    ''' <summary>
    ''' Dispose is declared directly rather than by inheriting IDisposable, so a Using block over
    ''' this interface type will not compile.
    ''' </summary>
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
