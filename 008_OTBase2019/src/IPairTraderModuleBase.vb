Imports System.Runtime.InteropServices

''' <summary>
''' Represents the pair trader module.
''' </summary>
<Guid("FAEA8062-B13C-4E5C-ADA0-C59E815121DF")> _
Public Interface IPairTraderModuleBase
    ''' <summary>
    ''' Initializes the module.
    ''' </summary>
    ''' <param name="nParentHandle"></param>
    ''' <param name="bLoadSettings"></param>
    ''' <remarks></remarks>
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    ''' <summary>
    ''' Shows the module user interface.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ShowUI()

    ''' <summary>
    ''' Releases the module.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

    ''' <summary>
    ''' Analyzes a symbol.
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="bReloadData"></param>
    ''' <remarks></remarks>
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    ''' <summary>
    ''' Sets the number of bars displayed.
    ''' </summary>
    ''' <param name="nNumBars"></param>
    ''' <remarks></remarks>
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface
