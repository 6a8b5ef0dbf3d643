Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.GuidAttribute("690F6D59-252F-4E51-901C-26D883C9E770")> _
Public Interface ISeasonalityModuleBase

    ''' <summary>
    ''' Unlike the pair trader module, loading settings is a separate LoadSettings call rather than
    ''' an Initialize flag.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()

    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Ordinary method, not IDisposable, so a Using block will not call it.
    ''' </summary>
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    ' This property determines whether or not charts are plotted relative to a reference symbol
    Property MarketRelative() As Boolean

    ' This property defines a symbol with which to compare interested symbol on a chart
    Property ReferenceSymbol() As String

End Interface
