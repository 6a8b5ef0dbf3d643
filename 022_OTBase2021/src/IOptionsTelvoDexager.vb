Imports System.Collections.Generic
' Loads, shares and updates IOptionable objects.

<System.Runtime.InteropServices.Guid("F7F02972-FB1C-4D0A-9566-05E4ABD322CF")> _
Public Interface IOptionsTelvoDexager

    ' Callback required for BeginUpdateOptionable and EndUpdateOptionable.
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)

    ''' <summary>
    ''' Read-only; the manager sets it itself.
    ''' </summary>
    ReadOnly Property Busy() As Boolean


    ''' <summary>
    ''' The window handle is passed as Integer.
    ''' </summary>
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ' Return an instantiated IOptionable object. If the IOptionable object is currently being used by another window, it
    ' will return a new IOptionable object, or a reference to one on the same symbol series
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    ' Decrease the IOptionable reference count. This will unload the IOptionable object when it goes down to zero,
    ' or just dec the reference count and leave it open
    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer

    ''' <summary>
    ''' bChain and bModeledData pick which parts to update.
    ''' </summary>
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Strikes and months are given as minus and plus counts around the contracts in oRefContracts.
    ''' </summary>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Keyed by the same four-part symbol key as LoadOptionable.
    ''' </summary>
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ' Start the updating process on a separate thread.
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult

    ' Block until the work is complete.
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ''' <summary>
    ''' Sorts through a non-generic IComparer, for a symbol and stock price.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
End Interface
