' Declares a module whose Initialize takes an Integer parent handle and a settings flag, with
' ShowUI and Analyze keyed by the four-part symbol key and Dispose as a plain Sub.
#Region " Interfaces "

<System.Runtime.InteropServices.Guid("F2639F06-9BD8-401D-B73E-1173CD04829C")> _
Public Interface IMoneyZoneModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface

#End Region
