' Declares the COM-visible contract for an instrument that carries an option chain. It covers live
' and historical chains, sorting, and lookup of contracts by symbol, by strike and expiration, or
' by moneyness. It also has pricing helpers for implied volatility, option price and fair value.
' Historical data has its own group of members: LoadHistChain, SortHistorical,
' GetHistOptionContract, GetSortedHistChainGroupedByDate and ClearHistChain. Several methods
' return extra values through ByRef parameters alongside their own result.
Imports System.Runtime.InteropServices

<Guid("8C47C593-4BC1-462B-B816-FB8DDA4EBC39")>
Public Interface IOptionable
    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Because it is Default, a caller can write oOptionable(bCall) to get a chain. The Boolean
    ''' picks which of the two chains comes back as an IList of contracts.
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    ''' <summary>
    ''' Default is a VB keyword, so the member is bracketed as [Default]. The members are 0, 1 and 2
    ''' in declared order.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    Property SortField() As enuSortingField
    Property LastUpdated() As Date
    Property MostRecentQuoteTime() As Date

    ''' <summary>
    ''' The values run 0 to 2. GetContractsByInTheMoney takes one of them as nMoneyOffset.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

    ReadOnly Property HasChain() As Boolean
    ReadOnly Property HasWeeklyOptions() As Boolean

    ReadOnly Property HistoryStartDate() As Date
    ''' <summary>
    ''' Each of these takes an array of dates and returns an array of Singles rather than one total.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    ''' <summary>
    ''' Besides its Boolean result, this fills fInterestRate and fImpliedVolatility through ByRef,
    ''' so whatever the caller passes in those may be overwritten.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
    Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Each argument is a SortedList keyed by Date, so its entries iterate in ascending date order
    ''' and no date can appear twice. Each date maps to an array of IOption.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))
    ''' <summary>
    ''' It takes a non-generic IComparer, so the comparer receives Object arguments and must cast
    ''' them itself.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()
    Sub ClearHistChain()
    Sub ClearTempCache(ByVal bForce As Boolean)

    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As IOptionContract

    ''' <summary>
    ''' Both methods return a SortedList keyed by Date, iterated in ascending date order, with each
    ''' date holding an array of contracts.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
    Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double

    ''' <summary>
    ''' The record structure is filled through the ByRef argument, separately from the Boolean
    ''' result.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface
