Imports System.Collections.Generic
''' <summary>
''' An object that supports options on a symbol must implement this.
''' </summary>
<System.Runtime.InteropServices.Guid("03EB3D96-4E6A-40FD-95AA-2837E0A175B8")> _
Public Interface IOptionable

''' <summary>
''' Get or set whether option trading is supported.  This also indicates that option data is available.
''' </summary>
''' <value></value>
''' <remarks>
''' The options data may not have been loaded if the symbol is closed or if no options exist, however it is static whether
''' options can exist on it so this value indicates that.
''' </remarks>
''' <history>
''' </history>
Property SupportsOptions() As Boolean

''' <summary>
''' Get the list of calls or puts.
''' </summary>
''' <param name="bCall">True to get calls, False to get puts</param>
''' <value></value>
''' <returns>List of contracts sorted in ascending order of strike price.</returns>
''' <remarks>
''' </remarks>
''' <history>
''' </history>
Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

''' <summary>
''' Specifies how the optionable object is sorted.
''' </summary>
''' <history>
''' </history>
Enum enuSortingField

   ''' <summary>
   ''' Sort by expiration and strike price.
   ''' </summary>
   [Default]

   ''' <summary>
   ''' Sort by in the money expirations and strike price.
   ''' </summary>
   InTheMoney

   ''' <summary>
   ''' Sort is defined by custom sort.
   ''' </summary>
   Customized

End Enum

''' <summary>
''' Gets or sets how the chain is sorted
''' </summary>
''' <value></value>
''' <history>
''' </history>
Property SortField() As enuSortingField

''' <summary>
''' Gets value indicating whether a chain is loaded.
''' </summary>
''' <value></value>
''' <remarks>
''' The value is true if the chain is loaded, or has been downloaded and loaded. 
''' </remarks>
''' <history>
''' </history>
ReadOnly Property HasChain() As Boolean

''' <summary>
''' Start date of optionable history
''' </summary>
''' <remarks></remarks>
ReadOnly Property HistoryStartDate() As Date

''' <summary>
''' Get the interest rate and implied volatility for a particular option contract.
''' </summary>
''' <param name="dForDate">The date.</param>
''' <param name="bCall">Whether its a call or put.</param>
''' <param name="fStrikePrice">The strike price.</param>
''' <param name="dExpirationDate">The expiration date.</param>
''' <param name="fStockPrice">The stock price on that date.</param>
''' <param name="fInterestRate">Set to the interest rate on that date.</param>
''' <param name="fImpliedVolatility">Set to the implied volatility.</param>
''' <returns>Whether to show it as recommended.</returns>
''' <remarks>
''' The option contract is identified by a strike price, expiration date and whether its a call.  The underlyer price
''' is passed so that either the implied volatility or the option price can be computed from its counterpart, since both
''' are needed for the calculation.
''' </remarks>
''' <history>
''' </history>
Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, _
                        ByVal dExpirationDate As Date, ByVal fStockPrice As Single, _
                        ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

''' <summary>
''' Get the implied volatility of the underlier
''' </summary>
''' <param name="dOnDate">The chain date</param>
''' <returns>Implied Volatility of underlier</returns>
Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

''' <summary>
''' Compute the implied volatility for the specified option contract.
''' </summary>
''' <param name="dOnDate">The date.</param>
''' <param name="bCall">Whether its a call or put.</param>
''' <param name="fStrikePrice">The strike price.</param>
''' <param name="dExpirationDate">The expiration date.</param>
''' <param name="fStockPrice">The stock price to use for the calculation.</param>
''' <returns>The implied volatility.</returns>
''' <remarks>
''' The option contract is identified by a strike price, expiration date and whether its a call.  
''' </remarks>
''' <history>
''' </history>
Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, _
                       ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, _
                       ByVal fStockPrice As Single) As Single

''' <summary>
''' Compute the option price for the specified option contract.
''' </summary>
''' <param name="dOnDate">The date.</param>
   ''' <param name="bCall">Whether its a call or put.</param>
   ''' <param name="fStrikePrice">The strike price.</param>
''' <param name="dExpirationDate">The expiration date.</param>
''' <param name="fStockPrice">The stock price to use for the calculation.</param>
''' <returns>The price.</returns>
''' <remarks>
''' The option contract is identified by a strike price, expiration date and whether its a call.  
''' </remarks>
''' <history>
''' </history>
Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, _
                     ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, _
                    ByVal fStockPrice As Single) As Single

''' <summary>
''' Load the historical chain
''' </summary>
''' <param name="oCallList">Call options lists</param>
''' <param name="oPutList">Put options lists</param>
''' <remarks></remarks>
Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))

''' <summary>
''' Sort the option chain in ascending order of strike and expiration.
''' </summary>
''' <param name="fStockPrice">The current price, used if sort is on InTheMoney.</param>
''' <param name="oComparer">The custom comparer, used if sort is on Custom.</param>
''' <param name="bForceSort">True to force a new sort if the object is already sorted.</param>
Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

''' <summary>
''' Sort Historical option in ascending order of expiration and strike.
''' </summary>
''' <remarks></remarks>
Sub SortHistorical()

''' <summary>
''' Clear the historical chain
''' </summary>
''' <remarks></remarks>
Sub ClearHistChain()

 ''' <summary>
 ''' Get the index of a particular contract.
 ''' </summary>
 ''' <param name="fStrike">The strike</param>
 ''' <param name="dExpDate">The expiration</param>
 ''' <param name="bCall">True to get from the call list, False to get from the put list</param>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

 ''' <summary>
 ''' Get the option with a specified contract.
 ''' </summary>
 ''' <param name="sOptionSymbol">Symbol of option to lookup.</param>
 ''' <returns>Contract or Nothing if not found.</returns>
 ''' <remarks>
 ''' </remarks>
 Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

 ''' <summary>
 ''' Counterpart of GetOptionContract that looks the option symbol up in the historical chain
 ''' instead of the real one. The historical chain is the one LoadHistChain fills, SortHistorical
 ''' orders and ClearHistChain empties. It is kept apart from the real chain that Chain and
 ''' GetOptionContract read. BuildHistContractFromOptionSymbol makes the same historical kind of
 ''' contract, and IOption.IsFromRealChain tells a real-chain contract from a historical one.
 ''' </summary>
 Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

 ''' <summary>
 ''' Build a historical contract for the given option symbol
 ''' </summary>
 ''' <param name="sOptionSymbol">IQ Symbol of option to lookup.</param>
 ''' <remarks></remarks>
 Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

''' <summary>
''' Returns a single contract, not a list, despite the plural name. fAmount is measured in the
''' unit that nMoneyOffset selects, and that enum is declared just below. It counts strike
''' increments for enuStrike, Average True Range multiples for enuATR and price points for
''' enuPoints. So fAmount 2 means two strikes away with enuStrike, two ATRs away with enuATR and
''' two points away with enuPoints. bCall picks the call or put side, as it does in Chain.
''' fStockPrice is the same kind of value that Sort takes for InTheMoney ordering.
''' </summary>
Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, _
                           ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, _
                           ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String) As IOptionContract

''' <summary>
''' Type of money offset for a strike price.
''' </summary>
Enum enuMoneyOffset

   ''' <summary>
   ''' Money from stike is defined by specific strike price increments.
   ''' </summary>
   enuStrike

   ''' <summary>
   ''' Money from strike is defined by number of Average True Range (ATR).
   ''' </summary>
   enuATR

   ''' <summary>
   ''' Money from strike is defined by number of price points
   ''' </summary>
   enuPoints

End Enum

''' <summary>
''' Get the chain of CBOE traded calls/puts grouped by unique expiration date
''' </summary>
''' <param name="bCall">Get call chain or put chain.</param>
''' <returns>The sorted list of options.</returns>
''' <history>
''' </history>
Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

''' <summary>
''' Get the historical chain of CBOE traded calls/puts grouped by unique expiration date
''' </summary>
''' <param name="bCall">Get call chain or put chain.</param>
''' <returns>The sorted list of options.</returns>
''' <remarks></remarks>
Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

End Interface
