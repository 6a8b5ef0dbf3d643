Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("D383C875-D6F6-464A-A89E-A5D867030943")> _
Public Interface IOptionable

#Region "Enumerations"

    ''' <summary>
    ''' Default is bracketed because it is a VB keyword. As value 0, it is also what an unset
    ''' SortField holds.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    ''' <summary>
    ''' enuStrike is 0, the value an unset money offset takes.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

#End Region

    ' If false Chain will return nothing
    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Chain is the Default property: optionable(True) gives the call chain and optionable(False)
    ''' the put chain. Check the result for Nothing before indexing it.
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    ' Field contracts should be sorted by.
    Property SortField() As enuSortingField

    ' Last time this object was updated.
    Property LastUpdated() As Date

    ' Last quote acquired (pricing changes constantly).
    Property MostRecentQuoteTime() As Date

    ' True if chain is available, which should always be, unless there
    ' are no options for this optionable.
    ReadOnly Property HasChain() As Boolean

    ' True if chain has a weekly options with expiration on Fridays.
    ReadOnly Property HasWeeklyOptions() As Boolean

    ' Earliest time of historical chain data provided by this object.
    ReadOnly Property HistoryStartDate() As Date

    ' Sums the volume of some dates for this optionable.
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ' Sums the open interest of some dates for this optionable.
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ' Gets relevant option stats for a date/contract.
    Function GetOptionStats(ByVal dForDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single, _
                            ByRef fInterestRate As Single, _
                            ByRef fImpliedVolatility As Single) As Boolean

    ' Gets implied volatility for underlier.
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    ' Gets implied volatility for a date/contract.  
    Function ImpliedVolatility(ByVal dOnDate As Date, _
                               ByVal bCall As Boolean, _
                               ByVal fStrikePrice As Single, _
                               ByVal dExpirationDate As Date, _
                               ByVal fStockPrice As Single) As Single

    ' Gets the price for a date/contract.
    Function OptionPrice(ByVal dOnDate As Date, _
                         ByVal bCall As Boolean, _
                         ByVal fStrikePrice As Single, _
                         ByVal dExpirationDate As Date, _
                         ByVal fStockPrice As Single) As Single

    ' ENHANCED: REAL-TIME + HISTORICAL DATA ------------------------------------

    ' Gets the price for a date/contract.
    Function OptionPriceEx(ByVal dOnDate As Date, _
                           ByVal bCall As Boolean, _
                           ByVal fStrikePrice As Single, _
                           ByVal dExpirationDate As Date, _
                           ByVal fStockPrice As Single) As Single
    ''' <summary>Loads historic chain and caches it.</summary>
    ''' <param name="oCallList">List of call options</param>
    ''' <param name="oPutList">List of put options</param>
    ''' <remarks>Caller is responsible for sorting list.</remarks>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))
    ' Sorts chain.
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

    ' Sorts historical chain.
    Sub SortHistorical()

    ' Clears historical chain.
    Sub ClearHistChain()

    ' RUNTIME --------------------------------------------------------------------
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
    ''' <summary>
    ''' Both lookups take the option's own symbol, not the underlier's.
    ''' </summary>
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    ''' <summary>
    ''' Same argument as GetOptionContract, but resolved against the historical chain.
    ''' </summary>
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    ''' <summary>
    ''' Builds a contract for historical chain.
    ''' </summary>
    ''' <param name="sOptionSymbol">Symbol of option</param>
    ''' <returns>Contract object.</returns>
    ''' <remarks>
    ''' No prices are available due to the fact that for historical chain
    ''' we don't have historical option prices.  Run-time will have access only to
    ''' a option's price, Black & Scholes-derived IV, and model-based
    ''' theoretical interest rate as of BSV generation time.
    ''' </remarks>
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    ''' <summary>
    ''' Returns one contract, not a list. All arguments are passed by value, so the returned
    ''' contract is the only output.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, _
                                      ByVal bITM As Boolean, _
                                      ByVal nMoneyOffset As enuMoneyOffset, _
                                      ByVal nOffsetToCurrentExpDate As Integer, _
                                      ByVal nMonthIncrement As Integer, _
                                      ByVal bCall As Boolean, _
                                      ByVal fStockPrice As Single, _
                                      ByVal dDate As Date, _
                                      ByVal sUnderlyerSymbol As String, _
                                      ByVal bUseWeeklyOptions As Boolean) As IOptionContract

    ''' <summary>
    ''' A SortedList keeps its Date keys in ascending order and allows one entry per date, so the
    ''' first key is the earliest date. The same holds for the lists passed to LoadHistChain: adding
    ''' a date that is already present throws. Only the contract arrays under each key are left
    ''' unordered.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As System.Collections.Generic.SortedList(Of Date, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As System.Collections.Generic.SortedList(Of Date, IOptionContract())
    ''' <summary>
    ''' The record comes back through tModeledData, separately from the Boolean result.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface
