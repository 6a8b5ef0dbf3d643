Imports System.Runtime.InteropServices
Imports System.Collections.Generic

''' <summary>
''' The Guid fixes the COM identity. Keep it and the member order, because COM clients bind to both.
''' </summary>
<Guid("A0573278-55BF-43A3-B6F0-00B2CBF8F98F")>
Public Interface IOptionable

    ''' <summary>
    ''' No explicit values, so Default is 0, InTheMoney 1 and Customized 2. Add new members at the
    ''' end.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    ' enum for GetContractsByMoneyness and similar function.
    Enum enuMoneyOffset
        ''' <summary>
        ''' Implicit values are enuStrike 0, enuATR 1 and enuPoints 2. Inserting a member changes
        ''' what existing callers' numbers mean.
        ''' </summary>
        enuStrike
        enuATR
        enuPoints
    End Enum

    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' This is the Default property, so oOptionable(bCall) returns the chain for that side.
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)
    Property SortField() As enuSortingField

    '-----------------------------------------------------------------------
    'LastUpdated
    ' Description : Get the DateTime of the last update. Unless the calendar 
    ' of the exchange is taken into account, the Optionable object cannot
    ' detect the need for an update, by itself.
    Property LastUpdated() As DateTime
    Property MostRecentQuoteTime() As DateTime

    ReadOnly Property HasChain() As Boolean

    ReadOnly Property HasWeeklyOptions() As Boolean

    ReadOnly Property HistoryStartDate() As DateTime

    ''' <summary>
    ''' Returns Single sums, so totals past about seven digits are rounded.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As DateTime) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As DateTime) As Single()

    '-----------------------------------------------------------------------
    'GetOptionStats
    ' Description : Get the Interest rate and Implied volatility for that date
    '-----------------------------------------------------------------------
    Function GetOptionStats(ByVal dForDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    '-----------------------------------------------------------------------
    'Description: These functions calculate option stats. The underlier IV is calculated 
    'based on the stock's market price and option prices. OptionIV is calculated based on 
    'the underlying iv and price. These functions are slow since they must do a lot of 
    'collection delving to find the right option prices. 
    '-----------------------------------------------------------------------
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As DateTime) As Single
    Function ImpliedVolatility(ByVal dOnDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single) As Single
    Function OptionPrice(ByVal dOnDate As DateTime, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As DateTime, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Both lists are keyed by DateTime. SortedList.Add throws ArgumentException on a duplicate
    ''' date, so group each date's options into one array before adding.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of DateTime, IOption()), ByVal oPutList As SortedList(Of DateTime, IOption()))
    ''' <summary>
    ''' The comparer is the non-generic IComparer, so it receives Object and must cast to the
    ''' element type itself.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()
    Sub ClearHistChain()

    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract
    ''' <summary>
    ''' Ten positional parameters. nMoneyOffset takes enuMoneyOffset, the enum defined above for
    ''' this family of calls.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean,
                    ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer,
                    ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single,
                    ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean) _
                    As IOptionContract
    ''' <summary>
    ''' A SortedList keyed by date, so the groups enumerate in ascending date order.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of DateTime, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of DateTime, IOptionContract())
    ''' <summary>
    ''' The record is a ByRef output. Read it only when the function returns True.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean
End Interface
