' Declares the option data model. IOption identifies one contract by symbol, underlying, call or
' put, strike and expiration, and supports cloning, copying properties, binary persistence and
' ordering through IComparable. IOptionContract pairs an IOption with quote fields and history
' lookups keyed by a data-point object and record index. IOptionable holds the chain for one
' underlying: it sorts it, groups it by expiration, finds contracts by moneyness and prices
' options for a date. IOptionsTelvoDexager loads and unloads IOptionable objects and refreshes
' their data either synchronously or through a matched Begin and End pair.
Option Explicit On


Imports System.IO
Imports System.Collections.Generic


''' <summary>
''' Inheriting IComparable lets collections of contracts sort with the default comparer, with no
''' explicit comparer needed.
''' </summary>
Public Interface IOption
    Inherits IComparable

    ''' <summary>
    ''' Clone returns a new object, while CopyProperties overwrites an existing one in place from
    ''' oSource.
    ''' </summary>
    Function Clone() As IOption
    Sub CopyProperties(ByVal oSource As IOption)
    ''' <summary>
    ''' BinaryReader reads fields in exactly the order BinaryWriter wrote them. FromBinary must
    ''' therefore mirror ToBinary field for field, or earlier saved data will be misread.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Property Symbol() As String
    ''' <summary>
    ''' OldSymbol is settable next to Symbol, so a contract can carry two symbol strings at once.
    ''' </summary>
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' The brackets are needed because Call is a VB keyword. Parameters elsewhere in this file use
    ''' the name bCall for the same choice.
    ''' </summary>
    Property [Call]() As Boolean
    Property StrikePrice() As Single
    Property ExpirationDate() As Date
    Property Unit() As Integer
    Property IsFromRealChain() As Boolean
    Property Type() As enuOptionType
    ''' <summary>
    ''' These four classifications are read-only, while Type beside them is settable.
    ''' </summary>
    ReadOnly Property IsRegular() As Boolean
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsIntraWeek() As Boolean
    ReadOnly Property IsQuarterly() As Boolean
End Interface


<Runtime.InteropServices.Guid("3BEB1B94-3AA7-4609-9CA6-8BAC139905F5")> _
Public Interface IOptionContract
    ''' <summary>
    ''' Contract is settable, so an existing quote object can be pointed at a different option.
    ''' </summary>
    Property Contract() As IOption
    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ''' <summary>
    ''' The only settable price field on this interface. All the other quote fields are read-only.
    ''' </summary>
    Property Last() As Single
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single

    ReadOnly Property IV() As Single
    ''' <summary>
    ''' Greek readings for the contract, exposed as read-only Single values.
    ''' </summary>
    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single
    ''' <summary>
    ''' The brackets are needed because Date is a VB type keyword.
    ''' </summary>
    ReadOnly Property [Date]() As Date


    ''' <summary>
    ''' A VB default property must take a parameter, so contract(oDp) reads TheoreticalLast without
    ''' naming it.
    ''' </summary>
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single
    ''' <summary>
    ''' Each history reading takes a data-point object and a record index. The same contract can
    ''' therefore be read against different data sets.
    ''' </summary>
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface

<Runtime.InteropServices.Guid("41A0D3DB-4196-439F-BE44-7A8055F460FD")> _
Public Interface IOptionable
    ''' <summary>
    ''' Values are 0, 1 and 2 in declared order. The brackets on Default are needed because it is a
    ''' VB keyword.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    ''' <summary>
    ''' Passed as nMoneyOffset to GetContractsByInTheMoney, together with fAmount.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

    Property SupportsOptions() As Boolean
    REM This method will generate greek from Options/futures Chain price and return option contract with greeks rather price
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)
    Property SortField() As enuSortingField
    ''' <summary>
    ''' Two separate settable times are kept, LastUpdated and MostRecentQuoteTime, and neither is
    ''' derived from the other here.
    ''' </summary>
    Property LastUpdated() As Date
    Property MostRecentQuoteTime() As Date
    ReadOnly Property HasChain() As Boolean
    ReadOnly Property HasWeeklyOptions() As Boolean
    ReadOnly Property HistoryStartDate() As Date

    ''' <summary>
    ''' Both methods take a date array and return a Single array, one for calls and one for puts
    ''' depending on bCall.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    ''' <summary>
    ''' fInterestRate and fImpliedVolatility come back by reference, and the Boolean result says
    ''' whether the stats were found.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, _
                                   ByVal bCall As Boolean, _
                                   ByVal fStrikePrice As Single, _
                                   ByVal dExpirationDate As Date, _
                                   ByVal fStockPrice As Single, _
                                   ByRef fInterestRate As Single, _
                                   ByRef fImpliedVolatility As Single) As Boolean
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
    Function ImpliedVolatility(ByVal dOnDate As Date, _
                                ByVal bCall As Boolean, _
                                ByVal fStrikePrice As Single, _
                                ByVal dExpirationDate As Date, _
                                ByVal fStockPrice As Single) As Single
    ''' <summary>
    ''' OptionPriceEx takes exactly the same parameters as OptionPrice. The two differ only in their
    ''' implementation.
    ''' </summary>
    Function OptionPrice(ByVal dOnDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single) As Single

    Function OptionPriceEx(ByVal dOnDate As Date, _
                                     ByVal bCall As Boolean, _
                                     ByVal fStrikePrice As Single, _
                                     ByVal dExpirationDate As Date, _
                                     ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Both lists are keyed by Date, and each key holds an array of contracts. SortedList keeps its
    ''' keys in ascending order as items are added.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), _
                       ByVal oPutList As SortedList(Of Date, IOption()))
    ''' <summary>
    ''' The stock price goes in with the comparer. bForceSort is the one flag on this call.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()
    ''' <summary>
    ''' ClearTempCache takes a force flag, while ClearHistChain takes none.
    ''' </summary>
    Sub ClearHistChain()
    Sub ClearTempCache(ByVal bForce As Boolean)
    ''' <summary>
    ''' Returns an Integer position for the given strike, expiration and side.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, _
                       ByVal dExpDate As Date, _
                       ByVal bCall As Boolean) As Integer
    ''' <summary>
    ''' Lookup by option symbol in three forms: the current chain, historical prices, and a contract
    ''' built from the symbol alone.
    ''' </summary>
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    'Method to get Historical options price based on Historical data
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    '@ Definitions: This method find contracts which are at options-chain based on moneyness 
    Function GetContractsByInTheMoney(ByVal fAmount As Single, _
                                    ByVal bITM As Boolean, _
                                    ByVal nMoneyOffset As enuMoneyOffset, _
                                    ByVal nOffsetToCurrentExpDate As Integer, _
                                    ByVal nMonthIncrement As Integer, _
                                    ByVal bCall As Boolean, _
                                    ByVal fStockPrice As Single, _
                                    ByVal dDate As Date, _
                                    ByVal sUnderlyerSymbol As String, _
                                    ByVal bUseWeeklyOptions As Boolean, _
                                    ByVal bRightEdge As Boolean, _
                                    ByVal bForceModeledData As Boolean) As IOptionContract
    '' ###############  Options chain function calls with group by expiry dates '##############
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, _
                                    ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
    ''' <summary>
    ''' Historical counterpart of the call above. The SortedList result lists expirations in
    ''' ascending date order.
    ''' </summary>
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, _
                                            ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())

    ''' <summary>
    ''' Returns a Double, while most price members here return Single.
    ''' </summary>
    Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double
    ''' <summary>
    ''' Fills tModeledData by reference. Read it only when the call returns True.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean
End Interface

''' <summary>
''' Loader and updater for IOptionable objects. Busy reports activity in progress.
''' </summary>
<Runtime.InteropServices.Guid("22440BD8-E21C-4A64-BB7B-63A2FC30654C")> _
Public Interface IOptionsTelvoDexager 'API
    ''' <summary>
    ''' The callback receives the same result object that BeginUpdateOptionable returns.
    ''' </summary>
    Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)
    ReadOnly Property Busy() As Boolean
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
    ''' <summary>
    ''' Returns an IOptionable for the symbol. UnloadOptionable takes that object back and returns
    ''' an Integer.
    ''' </summary>
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType) As IOptionable
    Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer
    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                          ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean,
                          ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' Refreshes only around the reference contracts, bounded by strike counts below and above and
    ''' month counts before and after. bIncludeWeekly widens the set.
    ''' </summary>
    Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                           ByVal nSymbolType As enuSymbolType,
                           ByVal oRefContracts As List(Of IOption),
                           ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer,
                           ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean,
                           ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                   ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Follows the .NET Begin and End pattern: each Begin call is matched by an EndUpdateOptionable
    ''' call with the returned result. oState travels with the result.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                    ByVal nSymbolType As enuSymbolType,
                                    ByVal bChain As Boolean,
                                    ByVal bModeledData As Boolean, ByVal oState As Object, _
                                    ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)
    ''' <summary>
    ''' Same sort as IOptionable.Sort, but the target is picked by symbol.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
End Interface
