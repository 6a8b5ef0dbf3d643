''' <summary>
''' Describes an object that carries option chains. The default property returns the current call or
''' put chain. A historical chain is loaded and cleared separately from the current one. The
''' interface also offers sorting, lookups by option symbol or by strike and expiration, and pricing
''' and volatility calculations for a given date, strike, expiration and underlying price.
''' </summary>
<System.Runtime.InteropServices.Guid("9F090C69-0DF8-4DCA-ABE0-38055477C6E7")>
Public Interface IOptionable
  Enum enuSortingField
    [Default]
    InTheMoney
    Customized
  End Enum

  Enum enuMoneyOffset
    enuStrike
    enuATR
    enuPoints
  End Enum

  Property SupportsOptions As Boolean
  ''' <summary>
  ''' Because this is the default property, obj(True) yields the call chain and obj(False) the put
  ''' chain.
  ''' </summary>
  Default ReadOnly Property Chain(bCall As Boolean) As IList(Of IOptionContract)
  Property SortField As enuSortingField
  Property LastUpdated As Date
  Property MostRecentQuoteTime As Date

  ReadOnly Property HasChain As Boolean
  ReadOnly Property HasWeeklyOptions As Boolean
  ReadOnly Property HistoryStartDate As Date

  Function VolumeSum(bCall As Boolean, adDates() As Date) As Single()
  Function OpenInterestSum(bCall As Boolean, adDates() As Date) As Single()

  ''' <summary>
  ''' The interest rate and implied volatility come back through ByRef arguments. The Boolean result
  ''' is separate from those values.
  ''' </summary>
  Function GetOptionStats(dForDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean
  Function ImpliedVolatilityUnderlier(dOnDate As Date) As Single
  Function ImpliedVolatility(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single
  Function OptionPrice(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single
  Function OptionPriceEx(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single
  ''' <summary>
  ''' Historical contracts arrive as two date-keyed sorted lists, one for calls and one for puts,
  ''' each date holding an array of IOption.
  ''' </summary>
  Sub LoadHistChain(oCallList As SortedList(Of Date, IOption()), oPutList As SortedList(Of Date, IOption()))
  Sub Sort(fStockPrice As Single, oComparer As IComparer, bForceSort As Boolean)
  Sub SortHistorical()
  Sub ClearHistChain()
  Sub ClearTempCache(bForce As Boolean)
  Function GetIndexOf(fStrike As Single, dExpDate As Date, bCall As Boolean) As Integer
  Function GetOptionContract(sOptionSymbol As String) As IOptionContract
  Function GetHistOptionContract(sOptionSymbol As String) As IOptionContract
  Function BuildHistContractFromOptionSymbol(sOptionSymbol As String) As IOptionContract
  ''' <summary>
  ''' Of the many inputs, nMoneyOffset chooses among the strike, ATR and points members of
  ''' enuMoneyOffset. bITM picks in- or out-of-the-money, and the weekly, right-edge and
  ''' modeled-data flags further shape the choice.
  ''' </summary>
  Function GetContractsByInTheMoney(fAmount As Single, bITM As Boolean, nMoneyOffset As enuMoneyOffset, nOffsetToCurrentExpDate As Integer, nMonthIncrement As Integer, bCall As Boolean, fStockPrice As Single, dDate As Date, sUnderlyerSymbol As String, bUseWeeklyOptions As Boolean, bRightEdge As Boolean, bForceModeledData As Boolean) As IOptionContract
  ''' <summary>
  ''' Both grouped views return contracts bucketed by date in a SortedList, so iteration runs in
  ''' ascending date order.
  ''' </summary>
  Function GetSortedChainGroupedByDate(bCall As Boolean, dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
  Function GetSortedHistChainGroupedByDate(bCall As Boolean, dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
  Function GetFairValue(oContract As IOptionContract, bLong As Boolean) As Double
  Function GetModeledDataRecord(dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface
