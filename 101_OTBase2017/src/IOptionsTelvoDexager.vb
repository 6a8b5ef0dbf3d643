' Declares a COM-exposed contract for loading, refreshing and releasing option data objects, each
' identified by the same four-part key of symbol, country, exchange and symbol type. Refreshes can
' run synchronously or through a Begin/End pair that reports back via a nested callback delegate.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID gives the interface a stable COM identity, so changing it breaks COM clients
''' already bound to it.
''' </summary>
<GuidAttribute("3E40CA67-9244-4F8F-B994-0D9B40950328")> _
Public Interface IOptionsTelvoDexager


#Region "Methods"

    ReadOnly Property Busy() As Boolean

    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Loaded objects are handed back through UnloadOptionable.
    ''' </summary>
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
    Function UnloadOptionable(ByVal oOptionable As OTBase2017.IOptionable) As Integer

    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Unlike UpdateOptionable, this takes a caller-supplied list of reference contracts plus
    ''' separate strike and month counts on each side.
    ''' </summary>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), _
                                     ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' The delegate is nested in the interface, and callbacks receive the typed async result.
    ''' </summary>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)
    ''' <summary>
    ''' Follows the Begin/End asynchronous pattern, so pair each call with EndUpdateOptionable.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult

    ''' <summary>
    ''' Accepts the general IAsyncResult, so the typed result returned by BeginUpdateOptionable can
    ''' be passed back as is.
    ''' </summary>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)
    ''' <summary>
    ''' The comparer is the non-generic IComparer, so implementations receive Object arguments and
    ''' must cast them themselves.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)


#End Region


End Interface
