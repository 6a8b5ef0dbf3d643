Imports System.Runtime.InteropServices

<Guid("49F42B4C-2DEB-46EA-AE04-371AE168A66E")> _
Public Interface IPairTraderModuleBase

    'Called by parent app, pass it this
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI() 'Called by Parent app, if user clicks pairtrader toolbar button

    ''' <summary>
    ''' Dispose is a member of this interface, not IDisposable, so a Using block cannot be applied
    ''' to a variable of this type.
    ''' </summary>
    Sub Dispose() 'Called by Parent app, before Me is destroyed
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface
