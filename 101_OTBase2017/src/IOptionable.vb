' Declares what an underlying that supports options exposes. Current call and put chains come
' through a default indexed property, and historical chains load from date-keyed sorted lists and
' clear through ClearHistChain. Sorting, contract lookups by strike, expiration, symbol or
' moneyness, and per-date pricing and volatility queries complete it. ClearTempCache takes a force
' flag for cached values.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<GuidAttribute("39828B61-C9DB-4072-9DBB-2EAF94703A64")> _
Public Interface IOptionable

    ''' <summary>
    ''' Chooses how fAmount in GetContractsByInTheMoney is measured; values run 0 to 2.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

    ''' <summary>
    ''' [Default] is bracketed because Default is a VB keyword.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Default property, so obj(True) and obj(False) each read one side's chain as an IList of
    ''' contracts.
    ''' </summary>
    ReadOnly Default Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    Property SortField() As enuSortingField

    Property LastUpdated() As Date

    Property MostRecentQuoteTime() As Date

    ReadOnly Property HasChain() As Boolean

    ReadOnly Property HasWeeklyOptions As Boolean

    ReadOnly Property HistoryStartDate As Date

    ''' <summary>
    ''' Both sums take a side and an array of dates and return a Single array.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    ''' <summary>
    ''' Returns Boolean success, with fInterestRate and fImpliedVolatility as ByRef outputs.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
    Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Same signature as OptionPrice, so callers choose between the two by name only.
    ''' </summary>
    Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Both lists are keyed by DateTime, so each date maps to exactly one IOption array; SortedList
    ''' rejects adding a duplicate date.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of DateTime, IOption()), ByVal oPutList As SortedList(Of DateTime, IOption()))
    ''' <summary>
    ''' Takes any IComparer together with the stock price and a bForceSort flag.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()

    Sub ClearHistChain()

    Sub ClearTempCache(ByVal bForce As Boolean)

    ''' <summary>
    ''' Returns an Integer index for a strike, expiration and side.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function BuildHistContractFromOptionSymbol(sOptionSymbol As String) As IOptionContract

    ''' <summary>
    ''' Eleven positional parameters covering the amount, ITM flag, offset unit, expiration offset
    ''' and month step, side, stock price, date, underlyer, weekly flag and bRightEdge.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean) As IOptionContract

    ''' <summary>
    ''' Returns a SortedList keyed by DateTime, with an IOptionContract array per key.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of DateTime, IOptionContract())

    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of DateTime, IOptionContract())

    ''' <summary>
    ''' Returns Boolean success and fills tModeledData through ByRef.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface
