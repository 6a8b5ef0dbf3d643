Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the identity COM clients bind to. Changing it, or reordering members (which moves
''' COM vtable slots), breaks clients built against this interface.
''' </summary>
<Guid("82088944-1C70-4378-B5B2-654CB82C1B28")> Public Interface IOptionsTelvoDexager
    '==========================================================================================================
    '= Properties
    '==========================================================================================================

    ReadOnly Property Busy() As Boolean
    '==========================================================================================================
    'Indicates that the option list is being updating or modified in anyway

    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
    '==========================================================================================================
    '= Parameters:
    '==========================================================================================================
    '= bForce     - When True, force an update, ignoring the current refresh cycle is in effect
    '=             setting and any options expire. This is used becasue the options expiration
    '=             time is different than the optionlist refresh setting.
    '==========================================================================================================
    '==========================================================================================================

    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer

    ''' <summary>
    ''' bChain chooses between the full chain and the basic optionable data, as with
    ''' BeginUpdateOptionable below. bModeledData is passed through as given.
    ''' </summary>
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Windows are counted from each reference contract. For example, nMinusStrikes 2 and
    ''' nPlusStrikes 3 ask for up to two strikes below and three above it. nMinusMonths 1 and
    ''' nPlusMonths 1 take one expiration month on each side of its date.
    ''' </summary>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), _
            ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, _
            ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean
    '==========================================================================================================
    'Updates (or adds) optionable data to the database which does not currently exist or whose data is too old
    '==========================================================================================================
    '= Parameters:
    '==========================================================================================================
    '= sSymbol   - optionable symbol
    '= oRefContracts  - List of Option contracts that contains the ExpirationDate, StrikePrice,
    '=               RolloverDate, OptionClass and other properties needed to match periods other than ExpirationDate
    '= nMinusStrikes, nPlusStrikes   - number of strikes in either direction from the reference contracts
    '= nMinusMonths, nPlusMonths     - number of expiration months to either side of the reference contract date
    '= bIncludeWeekly    - whether to include weekly contracts to whatever is truncated using the strike and expiration range
    '= bForce   - If True bypasses all limits on time and simply forces an update if possible
    '==========================================================================================================

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType) As Date

    'ASYNC Methods
    'Update an optionable basic data or full chain async
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, _
            ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult
    ''' <summary>
    ''' Follows the Begin/End asynchronous pattern. Pass in the result object that
    ''' BeginUpdateOptionable returned for the same update.
    ''' </summary>
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    'Sort methods
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

    ''' <summary>
    ''' The callback gets the same result type that BeginUpdateOptionable returns, so it can hand
    ''' that object on to EndUpdateOptionable.
    ''' </summary>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)

End Interface
