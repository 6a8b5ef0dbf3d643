Imports System.Runtime.InteropServices
''' <summary>
''' Interface for PairTrader
''' </summary>
''' <remarks>History:
''' 05/30/2008  Initial Release</remarks>
<Guid("B9748AB1-F310-4EAB-9961-9451ECC92A2F")> _
Public Interface IPairTraderModuleBase

   ''' <summary>
   ''' Initializing the pair trader module
   ''' </summary>
   ''' <param name="nParentHandle"></param>
   ''' <remarks></remarks>
   Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

   ''' <summary>
   ''' ShowUI
   ''' </summary>
   Sub ShowUI()

   ''' <summary>
   ''' Dispose
   ''' </summary>
   ''' <remarks></remarks>
   Sub Dispose()

    ''' <summary>
    ''' Analyzing given symbol
    ''' </summary>
    ''' <param name="sSymbol">symbol</param>
    ''' <param name="sCountry">Symbol's country</param>
    ''' <param name="sExchange">Symbol's exchange</param>
    ''' <param name="nSymbolType">Symbol's type</param>
    ''' <remarks></remarks>
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

   ''' <summary>
   ''' Set number of bars displayed on X-Axis
   ''' </summary>
   ''' <remarks></remarks>
   Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

End Interface
