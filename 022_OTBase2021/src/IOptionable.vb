' Exposes option data for one underlying: the current call or put chain through the default Chain
' property, and a historical chain loaded from two date-keyed sorted lists. It also offers pricing
' and implied-volatility helpers, contract lookups by index or option symbol, and chains grouped
' by date. Sort, SortHistorical and the clear calls act on the loaded chains. Modeled history
' comes back through a ByRef record.
Imports System.Collections.Generic
<System.Runtime.InteropServices.Guid("ABE2A228-F811-4958-9856-A18E70EB8D85")> _
Public Interface IOptionable
    ''' <summary>
    ''' [Default] is bracketed because Default is a reserved word in Visual Basic. It is the zero
    ''' value, so an unset SortField reads as Default.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    ''' <summary>
    ''' This is the type of nMoneyOffset passed to GetContractsByInTheMoney alongside fAmount.
    ''' enuStrike is 0.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

    Property SupportsOptions() As Boolean

    ' Get the "chain" of calls or puts as a "List" of IOptionContract.
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As Collections.Generic.IList(Of IOptionContract)

    Property SortField() As enuSortingField

    Property LastUpdated() As DateTime

    ' The most recent contract time of a day
    Property MostRecentQuoteTime() As DateTime

    ' Determine if we HaveRealChain
    ReadOnly Property HasChain() As Boolean

    ' Determine if we have weekly options
    ReadOnly Property HasWeeklyOptions() As Boolean

    ReadOnly Property HistoryStartDate() As DateTime

    ''' <summary>
    ''' VolumeSum and OpenInterestSum each take one side through bCall and an array of dates, and
    ''' return a Single array.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ''' <summary>
    ''' fInterestRate and fImpliedVolatility are ByRef and carry values back, separately from the
    ''' Boolean result.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As DateTime, ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, _
                            ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    ''' <summary>
    ''' ImpliedVolatility, OptionPrice and OptionPriceEx take the same five arguments in the same
    ''' order: date, side, strike, expiration and stock price.
    ''' </summary>
    Function ImpliedVolatility(ByVal dOnDate As Date, _
                               ByVal bCall As Boolean, _
                               ByVal fStrikePrice As Single, _
                               ByVal dExpirationDate As Date, _
                               ByVal fStockPrice As Single) As Single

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
    ''' Both lists are keyed by DateTime and hold an IOption array per key, with calls in one list
    ''' and puts in the other.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of DateTime, IOption()), ByVal oPutList As SortedList(Of DateTime, IOption()))

    ''' <summary>
    ''' Takes the stock price, a comparer and a force flag, whereas SortHistorical takes no
    ''' arguments.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

    Sub SortHistorical()

    Sub ClearHistChain()

    Sub ClearTempCache(ByVal bForce As Boolean)

    ''' <summary>
    ''' Returns an Integer index for a strike, expiration and side rather than a contract. The
    ''' lookups below find contracts by option symbol instead.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As DateTime, ByVal bCall As Boolean) As Integer

    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    ''' <summary>
    ''' There are twelve arguments, with Singles, Integers and Booleans in runs of the same type.
    ''' Argument order therefore matters, and named arguments help avoid silent mix-ups.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As IOptionContract

    ''' <summary>
    ''' Both grouping calls return a SortedList keyed by DateTime with an IOptionContract array per
    ''' key, so iteration runs in ascending date order.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of DateTime, IOptionContract())

    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of DateTime, IOptionContract())

    Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double

    ''' <summary>
    ''' Returns a Boolean and writes into a ByRef TypeOptionableHistoryRecord. This is the same
    ''' record type that DownloadOptionableHistory returns in IOmniDataDownload.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface
