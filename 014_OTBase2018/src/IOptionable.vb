' Contract for an underlying that carries option chains. It returns current chains through a
' Boolean-indexed default property, loads, sorts and clears historical chains, and looks up
' contracts by symbol or by moneyness offset. It also returns chains grouped into date-keyed
' sorted lists and prices options from volatility and interest rate. Historical chains come in
' through LoadHistChain as date-keyed lists of IOption arrays. The pricing calls take the stock
' price as an argument.
Imports System.Runtime.InteropServices

<Guid("446E53E5-1DB8-44DB-9B28-513F90DD6DE7")> _
Public Interface IOptionable
  Enum enuSortingField
    ''' <summary>
    ''' Default is bracketed because it is a Visual Basic keyword, and it holds 0, the enum's zero
    ''' value.
    ''' </summary>
    [Default] = 0
    InTheMoney = 1
    Customized = 2
  End Enum

  Enum enuMoneyOffset
    enuStrike = 0
    enuATR = 1
    enuPoints = 2
  End Enum

  Property SupportsOptions() As Boolean

  ''' <summary>
  ''' Because Chain is the Default property, oOptionable(bCall) returns the same list as
  ''' oOptionable.Chain(bCall).
  ''' </summary>
  Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

  Property SortField() As enuSortingField
  Property LastUpdated() As Date
  Property MostRecentQuoteTime() As Date

  ReadOnly Property HasChain() As Boolean
  ReadOnly Property HasWeeklyOptions() As Boolean
  ReadOnly Property HistoryStartDate() As Date

  Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
  Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

  ''' <summary>
  ''' Returns success as a Boolean, while fInterestRate and fImpliedVolatility come back ByRef.
  ''' </summary>
  Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean
  Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
  Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
  Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
  Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

  Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))
  ''' <summary>
  ''' Takes a non-generic IComparer, with bForceSort as a separate flag passed alongside it.
  ''' </summary>
  Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
  Sub SortHistorical()
  Sub ClearHistChain()
  Sub ClearTempCache(ByVal bForce As Boolean)
  Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

  Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
  Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
  Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

  ''' <summary>
  ''' bForceModeledData has no modifier, and Visual Basic then passes it ByVal.
  ''' </summary>
  Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, bForceModeledData As Boolean) As IOptionContract

  ''' <summary>
  ''' Both grouping functions return a SortedList keyed by Date, so the groups come back in
  ''' ascending date order.
  ''' </summary>
  Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
  Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())

  Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double

  Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean


End Interface
