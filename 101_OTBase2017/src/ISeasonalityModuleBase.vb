' Declares a module hosted by a parent app. Initialize takes the parent handle, LoadSettings takes
' nothing, and ShowUI and Analyze take a symbol identity. MarketRelative and ReferenceSymbol are
' plain settings.
Imports System.Runtime.InteropServices
<Guid("C7B233E3-58BD-4E21-B087-D8DA35EFAB93")> _
Public Interface ISeasonalityModuleBase
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose() 'Called by Parent app, before Me is destroyed
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Property MarketRelative() As Boolean

    Property ReferenceSymbol() As String
End Interface
