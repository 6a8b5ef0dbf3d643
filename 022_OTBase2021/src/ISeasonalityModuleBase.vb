' Declares a COM-visible seasonality module that starts from a parent window handle, is set up by
' reference symbol and market-relative flag, and shows UI for or analyzes one symbol.
Imports System.Runtime.InteropServices

<Guid("CC60FB8F-7B60-487A-8614-6BF9285A406D")> Public Interface ISeasonalityModuleBase

	Property ReferenceSymbol() As String
	Property MarketRelative() As Boolean

	Sub Initialize(ByVal nParentHandle As Integer)
	Sub LoadSettings()
	Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2021.enuSymbolType, ByVal bReloadData As Boolean)

End Interface
