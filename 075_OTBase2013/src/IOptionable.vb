Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionable"]/*' />
<Guid("C227776F-B373-409E-A7E0-3FAC4BEAA279")> _
Public Interface IOptionable

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_SupportsOptions"]/*' />
    Property SupportsOptions() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_Chain"]/*' />
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As System.Collections.Generic.IList(Of IOptionContract)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_SortField"]/*' />
    Property SortField() As enuSortingField


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_LastUpdated"]/*' />
    Property LastUpdated() As Date

    ''' <summary>
    ''' Most recent of the dates of these quotes:
    ''' 1.) underlyer quote
    ''' 2.) most active option quote
    ''' </summary>
    ''' <remarks>
    ''' Existing callers are assuming we will pick the underlyer quote or most active option quote, whichever is more recent.
    ''' </remarks>
    Property MostRecentQuoteTime() As Date

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_HasChain"]/*' />
    ReadOnly Property HasChain() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_HasWeeklyOptions"]/*' />
    ReadOnly Property HasWeeklyOptions() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionable_HistoryStartDate"]/*' />
    ReadOnly Property HistoryStartDate() As Date

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_VolumeSum"]/*' />
    Function VolumeSum(ByVal bCall As Boolean, _
                        ByVal adDates() As Date) As Single()

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_OpenInterestSum"]/*' />
    Function OpenInterestSum(ByVal bCall As Boolean, _
                        ByVal adDates() As Date) As Single()

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetOptionStats"]/*' />
    Function GetOptionStats(ByVal dForDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single, _
                            ByRef fInterestRate As Single, _
                            ByRef fImpliedVolatility As Single) As Boolean

    'Option pricing
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_ImpliedVolatilityUnderlier"]/*' />
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_ImpliedVolatility"]/*' />
    Function ImpliedVolatility(ByVal dOnDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single) As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_OptionPrice"]/*' />
    Function OptionPrice(ByVal dOnDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' This has the same parameter list and return type as OptionPrice. Callers choose between the
    ''' two by name only, so the signatures cannot distinguish them.
    ''' </summary>
    Function OptionPriceEx(ByVal dOnDate As Date, _
                            ByVal bCall As Boolean, _
                            ByVal fStrikePrice As Single, _
                            ByVal dExpirationDate As Date, _
                            ByVal fStockPrice As Single) As Single

    ' Historic support
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_LoadHistChain"]/*' />
    Sub LoadHistChain(ByVal oCallList As System.Collections.Generic.SortedList(Of Date, IOption()), _
                        ByVal oPutList As System.Collections.Generic.SortedList(Of Date, IOption()))

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_Sort"]/*' />
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_SortHistorical"]/*' />
    Sub SortHistorical()
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_ClearHistChain"]/*' />
    Sub ClearHistChain()
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetIndexOf"]/*' />
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetOptionContract"]/*' />
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetHistOptionContract"]/*' />
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_BuildHistContractFromOptionSymbol"]/*' />
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract

    ''' <summary>
    ''' Some OptionFinder Criteria are measured by ATR or % moneyness, not strike points.
    ''' </summary>
    ''' <param name="nMonthIncrement">-1, 0, or +1, the direction we need to go toward the ideal exp date.</param>
    ''' <param name="dDate">
    ''' current date, this is a desired expiration date, but the input to this property is the current date, not the exp date.
    ''' The delta between the two is [nMonthIncrement] months.</param>
    ''' <returns>the best option contract which conforms to fAmount ATR points out of the money AND CAN INCREASE GO ANOTHER [nMonthIncrement] MONTHS THE SAME DIRECTION.</returns>
    ''' <remarks>
    ''' In general, we have a desired expiration date on input.
    ''' We may have to search the chain for a previous or later expiration date first to see if it can satisfy this property.
    ''' We only go more than one month removed from our input date if our input month is already the most extreme valued month.
    ''' </remarks>
    Function GetContractsByInTheMoney( _
ByVal fAmount As Single, ByVal bITM As Boolean, _
        ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, _
        ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, _
        ByVal fStockPrice As Single, ByVal dDate As Date, _
        ByVal sUnderlyerSymbol As String, _
        ByVal bUseWeeklyOptions As Boolean _
        ) As IOptionContract

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetSortedChainGroupedByDate"]/*' />
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As System.Collections.Generic.SortedList(Of Date, IOptionContract())

    ' Get Sorted historical chains grouped by date (NOTE: the date is the expiration date, not the historical date; for the historical date, look at the IOptionContract.Date property)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionable_GetSortedHistChainGroupedByDate"]/*' />
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As System.Collections.Generic.SortedList(Of Date, IOptionContract())

    ''' <summary>
    ''' The Boolean result reports success, and tModeledData is filled ByRef. It uses the same
    ''' TypeOptionableHistoryRecord layout that IOmniDataDownload.DownloadOptionableHistory returns,
    ''' so both sources share one record shape.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

    ''' <summary>
    ''' This selects the unit of fAmount in GetContractsByInTheMoney: strike steps, ATR multiples or
    ''' price points. Values are implicit: enuStrike 0, enuATR 1, enuPoints 2. Inserting a member
    ''' renumbers the ones after it. Because it is nested, refer to it as
    ''' IOptionable.enuMoneyOffset.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
    End Enum

    ''' <summary>
    ''' Default needs brackets because it is a VB keyword. It is value 0, so a new SortField starts
    ''' there. InTheMoney is 1 and Customized is 2. Append new members rather than inserting them,
    ''' or stored or compared numbers shift.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum

End Interface
