' Declares option support for an underlying symbol: current call and put chains, a historical
' chain keyed by date, sorting, contract lookup, volatility and pricing helpers, and picking a
' contract by moneyness. Historical contracts go in through LoadHistChain and are read by
' GetHistOptionContract and GetSortedHistChainGroupedByDate. ClearHistChain and ClearTempCache
' drop what was loaded or cached. Chain is the default property, so an object can be indexed with
' True for calls and False for puts.
Imports System.Runtime.InteropServices
<Guid("FB3C9CED-6D89-434D-8D92-77B2157CEECD")> _
Public Interface IOptionable
    Enum enuSortingField
        ''' <summary>
        ''' Default is a Visual Basic keyword, hence the brackets; this member has value 0.
        ''' </summary>
        [Default]
        InTheMoney
        Customized
    End Enum
    Enum enuMoneyOffset
        ''' <summary>
        ''' enuStrike is 0, enuATR 1 and enuPoints 2. GetContractsByInTheMoney takes one of these
        ''' together with fAmount.
        ''' </summary>
        enuStrike
        enuATR
        enuPoints
    End Enum
    Property SupportsOptions() As Boolean
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)
    Property SortField() As enuSortingField
    Property LastUpdated() As DateTime
    Property MostRecentQuoteTime() As DateTime
    ReadOnly Property HasChain() As Boolean
    ReadOnly Property HasWeeklyOptions() As Boolean
    ReadOnly Property HistoryStartDate() As DateTime
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As DateTime) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As DateTime) As Single()
    ''' <summary>
    ''' fInterestRate and fImpliedVolatility are ByRef, so both can come back as results next to the
    ''' Boolean.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As DateTime) As Single
    Function ImpliedVolatility(ByVal dOnDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single) As Single
    Function OptionPrice(ByVal dOnDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single) As Single
    Function OptionPriceEx(ByVal dOnDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single) As Single
    ''' <summary>
    ''' Each list maps a date to an array of IOption, one list for calls and one for puts.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of DateTime, IOption()), ByVal oPutList As SortedList(Of DateTime, IOption()))
    ''' <summary>
    ''' Sorting takes the stock price together with a caller-supplied IComparer and a force flag.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()
    Sub ClearHistChain()
    Sub ClearTempCache(ByVal bForce As Boolean)
    ''' <summary>
    ''' A contract is found by strike, expiration and side, and its position is returned as an
    ''' Integer.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As DateTime, ByVal bCall As Boolean) As Integer
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract
    ''' <summary>
    ''' One contract is chosen from fAmount measured in nMoneyOffset units, in or out of the money,
    ''' an expiration offset and month step, side, stock price, date and underlying. Further flags
    ''' cover weekly options, the right edge and modeled data.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, _
                                      ByVal nMoneyOffset As enuMoneyOffset, _
                                      ByVal nOffsetToCurrentExpDate As Integer, _
                                      ByVal nMonthIncrement As Integer, _
                                      ByVal bCall As Boolean, ByVal fStockPrice As Single, _
                                      ByVal dDate As DateTime, ByVal sUnderlyerSymbol As String, _
                                      ByVal bUseWeeklyOptions As Boolean, _
                                      ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As IOptionContract
    ''' <summary>
    ''' Both return contract arrays keyed by date in a SortedList, whose keys stay in ascending
    ''' order, so iteration runs from the earliest date.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As DateTime) As SortedList(Of DateTime, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As DateTime) As SortedList(Of DateTime, IOptionContract())
    Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double
    ''' <summary>
    ''' The record is passed ByRef and filled by the callee, next to a Boolean result.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As DateTime, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean
End Interface
