' Manages optionable data for symbols. It can update all options data with optional progress, load
' or update one symbol's optionable, report when a symbol was last updated, and sort a chain. The
' update also has a Begin/End asynchronous form.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

<Guid("D11A71E1-1CA2-4740-B483-F0F353605A72")>
Public Interface IOptionsTelvoDexager

    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' hWnd is an Integer window handle, and bShowProgress and bForce control the progress display
    ''' and a forced update.
    ''' </summary>
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                                ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As DateTime

    '-----------------------------------------------------------------------
    ' This is a decomposition of sequence OptionsManager.UpdateOptionable -> 
    ' VendorDownload.DownloadChain. Begin and End are to be used when waiting 
    ' is not good, as in the negotiation dialog box, for example.
    '-----------------------------------------------------------------------
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As AsyncCallback) As IAsyncResult
    ''' <summary>
    ''' Completes the call started by BeginUpdateOptionable and takes the IAsyncResult it returned,
    ''' following the .NET Begin/End asynchronous pattern.
    ''' </summary>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ''' <summary>
    ''' Sorts a symbol's chain using the stock price fStock and the given comparer. bForceSort
    ''' matches the flag on IOptionable.Sort.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

End Interface
