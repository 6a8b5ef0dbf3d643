' Declares the COM-visible contract of a service that loads, unloads, refreshes and sorts
' optionable instruments identified by symbol, country, exchange and symbol type. Updates can run
' synchronously through UpdateOptionable or UpdateOptionablePartial. They can also run
' asynchronously through the BeginUpdateOptionable/EndUpdateOptionable pair, which reports through
' an UpdateOptionableAsyncCallback. A read-only Busy flag sits alongside.
Imports System.Runtime.InteropServices

<Guid("D62C0801-A572-4FC7-9EC4-47B24A094453")>
Public Interface IOptionsTelvoDexager
    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' The window handle is typed as a 32-bit Integer.
    ''' </summary>
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Begin/End follows the .NET asynchronous pattern. BeginUpdateOptionable returns a
    ''' CUpdateOptionableAsyncResult, which is the type the callback receives. Each Begin call
    ''' should be matched by an EndUpdateOptionable call with that result.
    ''' </summary>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)

    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
End Interface
