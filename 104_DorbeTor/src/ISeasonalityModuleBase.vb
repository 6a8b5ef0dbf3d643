' Contract for a seasonality analysis component that is given a parent handle in Initialize before
' use. Analyze and ShowUI both take the full symbol identity, and bReloadData chooses whether data
' is fetched again.
Imports System.Runtime.InteropServices

<Guid("27ECF3C2-D787-4762-8EDE-98661E7074C7")> _
Public Interface ISeasonalityModuleBase
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Property MarketRelative As Boolean
    Property ReferenceSymbol As String
End Interface
