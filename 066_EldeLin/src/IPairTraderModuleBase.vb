' Declares what a pair-trader module exposes to its host: setup against a parent handle, showing
' its UI, analysing one instrument, setting the bar count, and disposal.
Imports System.Runtime.InteropServices

#Region "Pair Trader Module Interface"
<Guid("C626A910-7E67-436C-8EE6-6495DEBF5E14")> _
Public Interface IPairTraderModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    ''' <summary>
    ''' The interface does not inherit IDisposable, so a Using block cannot manage it and callers
    ''' have to call Dispose directly.
    ''' </summary>
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

End Interface
#End Region
