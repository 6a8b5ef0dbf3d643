' Declares the contract for a component that refreshes options data and loads, unloads, updates,
' dates and sorts optionables, each keyed by symbol, country, exchange and symbol type. Updates
' come in a blocking form, a ranged partial form, and a Begin/End asynchronous pair whose callback
' delegate is declared inside the interface.
Imports System.Runtime.InteropServices

#Region "TelvoDexager EventNotify Interface"
''' <summary>
''' The Guid attribute fixes the interface's identity for COM interop, so existing COM clients
''' depend on it staying unchanged.
''' </summary>
<Guid("028EEC0F-9E20-4760-ACBF-D0D889F47989")> _
Public Interface IOptionsTelvoDexager

#Region "Delegates & Events"
    ''' <summary>
    ''' Because it is nested, code outside the interface refers to this delegate as
    ''' IOptionsTelvoDexager.UpdateOptionableAsyncCallback.
    ''' </summary>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)

#End Region

#Region "Public Methods"
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, _
                    ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
    ''' <summary>
    ''' Unlike UpdateOptionable, this form takes oRefContracts plus strike and month counts below
    ''' and above, and has no chain or modeled-data flags.
    ''' </summary>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal oRefContracts As List(Of IOption), _
                            ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, _
                            ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, _
                            ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean
    ''' <summary>
    ''' Takes the same four-part key as LoadOptionable and UpdateOptionable.
    ''' </summary>
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As Date
#End Region

#Region "Public Properties"
    ReadOnly Property Busy() As Boolean
    ''' <summary>
    ''' This is the asynchronous form of UpdateOptionable. The CUpdateOptionableAsyncResult it
    ''' returns is what EndUpdateOptionable takes, following the Begin/End IAsyncResult pattern.
    ''' oCallback receives a result of the same type.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, _
                                    ByVal bChain As Boolean, ByVal bModeledData As Boolean, _
                                    ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult
    ''' <summary>
    ''' The parameter is typed as the base IAsyncResult, so a CUpdateOptionableAsyncResult passes in
    ''' without a cast.
    ''' </summary>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)
#End Region

    ''' <summary>
    ''' oComparer is the non-generic IComparer, so it receives Object arguments and must cast
    ''' them itself.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
End Interface
#End Region
