Imports System.Runtime.InteropServices

' IOption defines the properties of OptionVue Option
Public Interface IOption
    Inherits IComparable

    ''' <summary>
    ''' Clone hands back an IOption, while CopyProperties fills this existing instance from
    ''' oSource. Only CopyProperties changes what current holders of this reference see.
    ''' </summary>
    Function Clone() As IOption

    Sub CopyProperties(ByVal oSource As IOption)

    ''' <summary>
    ''' ToBinary and FromBinary must write and read the same fields, in the same order and with
    ''' the same types. A BinaryReader has no field markers, so a field added to only one side
    ''' shifts every later read and corrupts the rest of the stream.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property Symbol() As String
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' The brackets are needed because Call is a Visual Basic keyword. The same call-or-put
    ''' flag appears as bCall throughout IOptionable.
    ''' </summary>
    Property [Call]() As Boolean
    ''' <summary>
    ''' Single holds about seven significant digits. A strike of 1234.5 is exact, but 0.1 is
    ''' stored as 0.100000001, so compare strikes on rounded values or with a tolerance, not
    ''' with =.
    ''' </summary>
    Property StrikePrice() As Single
    ''' <summary>
    ''' Date carries a time of day, so two values on the same calendar day with different times
    ''' are not equal.
    ''' </summary>
    Property ExpirationDate() As Date
    Property Unit() As Integer
    Property IsFromRealChain() As Boolean
    ''' <summary>
    ''' The brackets are needed because Type is a Visual Basic keyword.
    ''' </summary>
    Property [Type]() As enuOptionType

    ReadOnly Property IsRegular() As Boolean
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsQuarterly() As Boolean
End Interface

' IOptionContract defines behavior of option contract 
<Guid("901FF11D-A5D3-4917-9132-C2BAEC9C2FFE")>
Public Interface IOptionContract
    ''' <summary>
    ''' Contract is the only settable member here. The quote and Greek values have no setters on
    ''' this interface.
    ''' </summary>
    Property Contract() As IOption
    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ReadOnly Property Last() As Single
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single
    ReadOnly Property IV() As Single

    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single

    ReadOnly Property [Date]() As Date

    ''' <summary>
    ''' Because this is the Default property, oContract(oDp) reads TheoreticalLast(oDp). A bare
    ''' index on a contract therefore gives this theoretical value, not Last.
    ''' </summary>
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single

    'Historical data, only have values if recorded with historical importer
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' These share HistClose's oDp and nRec signature. There is no historical Vega, Bid or Ask.
    ''' </summary>
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
End Interface

''' <summary>
''' The Guids on this interface and its nested enums fix their COM identities, as elsewhere in
''' this file. The explicit enum values are the numbers COM clients see, so keep existing values
''' and add new members at the end.
''' </summary>
<Guid("E50C24B2-4E2B-47DD-B3CE-60AB51242D99")>
Public Interface IOptionFinderSettings
    <Guid("21C59EEC-4D6B-4F7C-9EC8-FB039DDD1494")>
    Enum enuOptionTargetType
        enuPoint = 0                ' Using a single point for the target
        enuRange = 1                ' Using a single range for the target
        enuDoubleRange = 2          ' Using double ranges for the target
        enuExpiration = 3           ' Going all the way to expiration
    End Enum

    <Guid("0B22EB72-06F7-49BE-BA3F-68247B6ED742")>
    Enum enuOptionFinderDirection
        enuBullish = 0
        enuBearish = 1
        enuNeutral = 2
        enuNeutralBullish = 3
        enuNeutralBearish = 4
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IOptionFinderSettings

    ''' <summary>
    ''' This typed CompareTo does not come from IComparable, which the interface does not
    ''' inherit. Sorting through this interface type with the default comparer therefore never
    ''' calls it, so pass a comparer that does.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer


    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    ''' <summary>
    ''' TargetType picks the target kind. The Point, Range and DoubleRange property groups below
    ''' match enuPoint, enuRange and enuDoubleRange by name, and enuExpiration has no group of
    ''' its own.
    ''' </summary>
    Property TargetType() As enuOptionTargetType

    ''' <summary>
    ''' The targets are strings, not numbers, so parsing and checks happen wherever they are
    ''' read. The Min and Max limits further down are typed numbers.
    ''' </summary>
    Property PointPrice() As String
    Property PointTime() As String
    Property PointLoss() As String

    Property RangePrice1() As String
    Property RangeTime1() As String
    Property RangePrice2() As String
    Property RangeTime2() As String

    Property RangeLoss1() As String
    Property RangeLoss2() As String

    Property DoubleRangePrice1() As String
    Property DoubleRangeTime1() As String
    Property DoubleRangePrice2() As String
    Property DoubleRangeTime2() As String
    Property DoubleRangePrice3() As String
    Property DoubleRangePrice4() As String

    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean

    Property RiskFixedLoss() As Boolean

    Property CurveLabelsPercent() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean

    ''' <summary>
    ''' Each Min and Max pair bounds one filter, and nothing in this interface keeps Min at or
    ''' below Max. Margin and loss amounts are Double, while price, volume, spread, IV and gain
    ''' limits are Single.
    ''' </summary>
    Property MarginMin() As Double
    Property MarginMax() As Double
    Property PriceMin() As Single
    Property PriceMax() As Single
    Property VolumeMin() As Single
    Property VolumeMax() As Single
    Property BidAskSpreadMin() As Single
    Property BidAskSpreadMax() As Single
    Property IVMin() As Single
    Property IVMax() As Single
    Property GainUnitMin() As Single
    Property GainUnitMax() As Single
    Property GainTotalValueMin() As Single
    Property GainTotalValueMax() As Single

    Property LossAmount() As Double
    Property AdjustedLossAmount1() As Double
    Property AdjustedLossAmount2() As Double

    Property IVMultiplier() As Single
    Property CalcMarginMax() As Double
    Property CalcRiskMax() As Double
    Property MaxPriceAtExpiration() As Single

    Property OptionFinderDirection() As enuOptionFinderDirection

    ''' <summary>
    ''' Dirty has no setter here, so callers cannot clear it through this interface.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean
End Interface

<Guid("920C54AE-93D4-4E39-86A5-3566CA69101A")>
Public Interface IOptionSearchDistance
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' As with IOptionFinderSettings, this is a typed CompareTo, not IComparable.CompareTo.
    ''' </summary>
    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer


    Property Leg1() As Integer
    Property Leg2() As Integer

    Property MinStrikeDistance() As Integer
    Property MinExpirationDistance() As Integer
    Property MaxStrikeDistance() As Integer
    Property MaxExpirationDistance() As Integer
End Interface

<Guid("162E52A8-E0D3-475D-A6CF-195321C3D1AC")>
Public Interface IOptionSearchEquivalency
    <Guid("3FC66756-EE36-4020-9C22-2C3D3EB06691")>
    Enum enuLegOperator
        enuLess = 0
        enuLessOrEqual = 1
        enuEqual = 2
        enuGreaterOrEqual = 3
        enuGreater = 4
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' As with IOptionFinderSettings, this is a typed CompareTo, not IComparable.CompareTo.
    ''' </summary>
    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer


    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer

    Property LegOperator() As enuLegOperator
End Interface

<Guid("A179291A-F02D-4FBC-A69E-176DBD042437")>
Public Interface IOptionSearchSettings
    <Guid("C9F69DC3-4405-47AE-B872-0E0C1994C486")>
    Enum enuOptionSearchObjective
        enuMargin = 0
        enuGainPercent = 1
        enuGainDollar = 2
        enuRiskDollar = 3
        enuRiskPercent = 4
        enuRewardRisk = 5
        enuTotalValue = 6
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IOptionSearchSettings

    ''' <summary>
    ''' As with IOptionFinderSettings, this is a typed CompareTo, not IComparable.CompareTo.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer


    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))

    ReadOnly Property Dirty() As Boolean

    Property SearchOptionSpace() As Boolean
    Property SearchObjective() As enuOptionSearchObjective
    Property Highest() As Boolean

    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean

    Property StrikeMinOffset() As Integer
    Property StrikeMaxOffset() As Integer
    Property ExpMinOffset() As Integer
    Property ExpMaxOffset() As Integer

    ''' <summary>
    ''' ReadOnly fixes only the reference; the caller can still add to or remove from the List
    ''' it returns. Whether such edits reach these settings depends on the implementation, so
    ''' change the sets through UpdateEquivalencies and UpdateDistances.
    ''' </summary>
    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As List(Of IOptionSearchDistance)

End Interface

<Guid("6E026723-B70D-4F61-8686-D56181D9591C")>
Public Interface IOptionable

    Enum enuMoneyOffset
        enuStrike = 0           ' From given Strike Price
        enuATR = 1              ' From ATR(1.5) of the Stock Price
        enuPoints = 2           ' From given points of the Stock Price
    End Enum

    ''' <summary>
    ''' These members have no explicit values, so they number by position: [Default] = 0,
    ''' InTheMoney = 1, Customized = 2. Inserting a member before Customized renumbers it.
    ''' [Default] is bracketed because Default is a Visual Basic keyword.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized                      ' Customized sorting 
    End Enum

    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' As the Default property, optionable(True) is Chain(True) and optionable(False) is
    ''' Chain(False).
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    Property SortField() As enuSortingField
    Property LastUpdated() As Date                      ' last date when Chain and History is updated from vendor
    Property MostRecentQuoteTime() As Date              ' last date when Chain is updated with Quote data from vendor
    ReadOnly Property HasChain() As Boolean             ' indicates if Chain is populated
    ReadOnly Property HasWeeklyOptions() As Boolean     ' indicates if there are weekly option contract inside chain 

    ReadOnly Property HistoryStartDate() As Date

    ''' <summary>
    ''' Both return Single sums, which lose exactness above 16,777,216. A total of 16,777,217
    ''' contracts is stored as 16,777,216.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ''' <summary>
    ''' fInterestRate and fImpliedVolatility are ByRef, so the method can read and overwrite
    ''' both. After the call they hold the method's values, not the caller's.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean
    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' SortedList keys are unique and kept in ascending date order, and SortedList.Add throws
    ''' ArgumentException on a repeated date. Build each list with one IOption array per date.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))

    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
    Sub SortHistorical()
    Sub ClearHistChain()

    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract
    ''' <summary>
    ''' nMoneyOffset says how fAmount is measured, following enuMoneyOffset: from a given
    ''' strike, from ATR(1.5) of the stock price, or in points from the stock price. One
    ''' contract is returned.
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
    ''' SortedList keeps its keys ascending, so index 0 holds the earliest date.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean
End Interface


<Guid("A5A2C279-7738-4A3B-A4E8-BD5F578D44F4")>
Public Interface IOptionsTelvoDexager

    ReadOnly Property Busy() As Boolean

    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' This is the Begin/End asynchronous pattern. Each BeginUpdateOptionable needs a matching
    ''' EndUpdateOptionable with the IAsyncResult it returned. oCallback may run on another
    ''' thread.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As AsyncCallback) As IAsyncResult
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)
End Interface


' IOrderNotification defines a trade to be performed once an Order is acknowledged.
<Guid("928B4D33-93C9-4FD5-A01A-0760DA99252A")>
Public Interface IOrderNotification
    Inherits IComparable

    ' Property Definitions.
    Property AccountName() As String            ' The Account name.
    Property Symbol() As String                 ' The security symbol.
    Property Country() As String                ' The security country.
    Property Exchange() As String               ' The security exchange.
    Property SymbolType() As enuSymbolType      ' The security type.
    ''' <summary>
    ''' IOrderNotificationCollection finds entries by account, symbol, country, exchange, symbol
    ''' type and date. Periodicity, Compression and the stop levels are not part of that key, so
    ''' two notifications that differ only in these map to the same entry.
    ''' </summary>
    Property Periodicity() As enuPeriodicity    ' Periodicity
    Property Compression() As Short             ' Compression.

    Property [Date]() As Date                   ' The acknowledgement date.

    Property ProfitStopLevel() As Double        ' The limit price.
    Property LossStopLevel() As Double          ' The stop price.
    Property Acknowledged() As Boolean          ' Indicates whether user has acknowledged this notification.
End Interface

' IOrderNotificationCollection
<Guid("33523192-BC32-4D60-BEFD-23507079B594")>
Public Interface IOrderNotificationCollection

    ' Clears all notifications from the collection.
    Sub ClearNotifications()

    ' Removes a single notification from the collection, given:
    '     sAccountName - The Account name.
    '     sSymbol      - The symbol of the Security.
    '     sCountry     - The country of the Security.
    '     sExchange    - The exchange of the Security.
    '     nSymbolType  - The type of the Security.
    '     dDate        - The notification date.
    Sub RemoveNotification(ByVal sAccountName As String, _
                           ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dDate As Date)

    ' Tests the existence of a notification in the collection and returns
    ' True if the notification exists, else returns False, given:
    '     sAccountName - The Account name.
    '     sSymbol      - The symbol of the Security.
    '     sCountry     - The country of the Security.
    '     sExchange    - The exchange of the Security.
    '     nSymbolType  - The type of the Security.
    '     dDate        - The notification date.
    Function ContainsNotification(ByVal sAccountName As String, _
                                  ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal dDate As Date) As Boolean

    ' Wraps Item(String, String, String, String, enuSymbolType, Date)
    Sub AddNotification(ByVal oNotification As IOrderNotification)

    ' Returns all notifications in the collection by account.
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    '                        C L A S S   P R O P E R T I E S                     *

    ' Item(String, String, String, String, enuSymbolType, Date) returns the Notification object
    ' at the specified account, symbol, country, exchange, symbol type, and date.  
    ' If no matching notification is found, returns Nothing.
    Default Property Notification(ByVal sAccountName As String, _
                                  ByVal sSymbol As String, _
                                  ByVal sCountry As String, _
                                  ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal dDate As Date) As IOrderNotification

    ' Returns all the notifications in the collection.
    ReadOnly Property Notifications() As IOrderNotification()

    ' Returns the number of the notifications in the collection.
    ReadOnly Property NumNotifications() As Integer
End Interface

' IOrderNotificationEventsNotify
<Guid("646CBF7B-6B89-48E0-A24E-ACEC5D3F1CAA")>
Public Interface IOrderNotificationEventsNotify

    ' OrderNotificationSubmitted informs Subscribers that a Notification Order was submitted.
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)

    ' OrderNotificationAcknowledged informs Subscribers that a Notification Order was acknowledged.
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)

    ' OrderNotificationRemoved informs Subscribers that a Notification Order was removed.
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    ' OrderNotificationHistoryAdded informs Subscribers that a Notification Order was added to the Notification History.
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)

    ' OrderNotificationHistoryDeleted informs Subscribers that a Notification Order was removed from the Notification History.
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ' Notifier's name
    ReadOnly Property Name() As String
End Interface

' IOrderEventsNotify
<Guid("9995FC05-38D7-45FB-A939-329B651B1815")>
Public Interface IOrderEventsNotify

    ' The oOrder's been submitted to broker.
    Sub OrderSubmitted(ByVal oOrder As IOrder)

    ' The Broker API indicated that it has recieved the oOrder (and wait for a reply
    Sub OrderAcknowledged(ByVal oOrder As IOrder)

    ' The oOrder's been executed.
    Sub OrderExecuted(ByVal oOrder As IOrder)

    ' The oOrder's being executed. Replaceable
    Sub OrderExecuting(ByVal oOrder As IOrder)

    ' The oOrder's Replace request has been succesfuuly placed
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)

    ' The oOrder's Replace request has been rejected
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)

    ' The oOrder's being removed.
    Sub OrderRemoved(ByVal oOrder As IOrder)

    ' There was an error when submitting oOrder.
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    ' The oOrder's being inserted into generic list of orders hosted by IOrderHistoryList
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)

    ' The oOrder's being removed from generic list of orders hosted by IOrderHistoryList
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ' Notifier's name
    ReadOnly Property Name() As String

End Interface

' IOrder defines a Trade to be submitted to a Broker.
<Guid("0B2537E5-D30B-43A5-9D96-6176A6282760")>
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' COM clients see these explicit numbers, so keep existing values and append new members
    ''' at the end.
    ''' </summary>
    <Guid("4D8487C5-F4D1-421C-90F6-AA900F1FB890")>
    Enum enuOrderClass                      ' Class of the Order, such as Stock, Future or Spread.
        enuStockFuture = 0                  ' 0 = Underlying stock or future
        enuCall = 1                         ' 1 = Call
        enuPut = 2                          ' 2 = Put
        enuSpread = 3                       ' 3 = Spread
        enuSpreadA = 4                      ' 4 = Spread to be exercised
        enuSpreadB = 5                      ' 5 = Spread to be offset
    End Enum

    <Guid("AFEC4D9A-3918-4791-A841-C36E9F2541B3")>
    Enum enuOrderType                       ' OrderTypes the Interface understands
        ''' <summary>
        ''' 0 is every Visual Basic enum's default, so an unset order type reads as enuNoOrder.
        ''' </summary>
        enuNoOrder = 0                      ' 0 = Unknown Order Type
        enuAON = 1
        enuCondOrdLimit = 2
        enuCondOrdMarket = 3
        enuDiscretionary = 4
        enuHidden = 5
        enuLimit = 6
        enuLimitClose = 7
        enuLimitOpen = 8
        enuLimitTrail = 9                   ' 9 = Trailing Limit Order (Loss Trigger)
        enuLimitTTO = 10                    ' 10 = Trigger on Close, Limit at Open if approaching Limit Price
        enuMarket = 11
        enuMarketClose = 12                 ' 12 = Market at Close
        enuMarketOpen = 13                  ' 13 = Market at Open
        enuMarketTrail = 14                 ' 14 = Trailing Market Order for Stops (Loss Trigger)
        enuMarketTTO = 15                   ' 15 = Trigger on Close, Market at Open if approaching Limit Price
        enuNormal = 16                      ' 16 = Normal Order Type (not NOW)
        enuNOW = 17                         ' 17 = Execute Now
        enuPartial = 18
        enuPNP = 19
        enuReserve = 20
        enuReserveDisc = 21
        enuReserveTTO = 22
        enuReservePEG = 23
        enuStopLimit = 24
        enuStopMarket = 25
        enuStopTTO = 26                     ' 26 = Trigger on Close, Market or Limit at open if approaching Stop Price (depends on gap)
        enuStopLimitTTO = 27                ' 27 = Trigger on Close, Limit at Open if approaching Stop Price
        enuStopTrail = 28                   ' 28 = Trailing Stop Order (Profit Trigger)
        enuThru = 29
        enuTrailingStop = 30
        enuTTOOrder = 31                    ' 31 = Trigger on Close, Market or Limit at Open if approaching Limit or Stop Price
        enuLimitStop = 32                   ' 32 = Depending on a criteria, uses Limit for Long and Stop for Short
        enuBarOpen = 33                     ' 33 = at Bar 1/3000th second of open
    End Enum

    <Guid("7EAA77BD-D8FB-4803-8189-1B5C1116D083")>
    Enum enuOrderEvent
        ''' <summary>
        ''' The numeric order is not the lifecycle order: enuOrderSubmitted = 14 is higher than
        ''' enuOrderExecuted = 3. Compare against specific values, never with &lt; or &gt;. An
        ''' unset event reads as 0, enuOrderNotSubmitted.
        ''' </summary>
        enuOrderNotSubmitted = 0            ' 0 = Inactive Order (deactivated).
        enuOrderAcknowleged = 1             ' 1 = acknowleged
        enuOrderLive = 2                    ' 2 = Live Order
        enuOrderExecuted = 3                ' 3 = Executed
        enuOrderCanceled = 4                ' 4 = Canceled
        enuOrderRejected = 5                ' 5 = Rejected
        enuOrderEnter = 6                   ' 6 = Entered, Live
        enuOrderRemoved = 7                 ' 7 = Removed
        enuOrderPriceUpdate = 8             ' 8 = Price Update
        enuOrderCancelRejected = 9          ' 9 = Cancel Rejected
        enuOrderReplacePlaced = 10          ' 10 = ReplacePlaced
        enuOrderReplaceRejected = 11        ' 11 = Replacement Rejected
        enuOrderExecuting = 12              ' 12 = Order being executed, Partial Fill.
        enuOrderStopped = 13                ' 13 = Order stopped
        enuOrderSubmitted = 14              ' 14 = Order submitted
        enuOrderPendingCancel = 15          ' 15 = Order in Pending Cancel State
    End Enum

    <Guid("E442FB12-2021-4E5C-8176-ECD84BAD58CA")>
    Enum enuTimeInForce
        ''' <summary>
        ''' An unset time in force reads as enuNone.
        ''' </summary>
        enuNone = 0                         ' TimeInForce not specified
        enuDay = 1
        enuDayNB = 2
        enuDayPlus = 3
        enuGTC = 4
        enuIOC = 5
        enuOPG = 6
    End Enum

    <Guid("E6F15C9A-17BF-444D-941D-171BB06A0F31")>
    Enum enuOrderAction
        enuNoAction = 0                     ' 0 = No Action
        enuBuy = 1                          ' 1 = BUY
        enuSell = 2                         ' 2 = SELL
        enuSellShort = 3                    ' 3 = SELL SHORT
        enuCover = 4                        ' 4 = COVER
    End Enum

    <Guid("E50A256F-09C9-47C9-A133-F3882D15CA62")>
    Enum enuOffsetDirection
        ''' <summary>
        ''' There is no "none" member, so an unset direction reads as enuAboveClose. Above and
        ''' below are interleaved (above: 0, 1, 4, 6, 7, 11; below: 2, 3, 5, 8, 9, 10), so a
        ''' single range test cannot separate them.
        ''' </summary>
        enuAboveClose = 0
        enuAboveHigh = 1
        enuBelowClose = 2
        enuBelowLow = 3
        enuAbovePriorFill = 4
        enuBelowPriorFill = 5
        enuAboveClosePrior = 6
        enuAboveHighPrior = 7
        enuBelowClosePrior = 8
        enuBelowLowPrior = 9
        enuBelowOpen = 10
        enuAboveOpen = 11
    End Enum

    <Guid("DB849AD2-DF8E-42DB-9775-559746D009DD")>
    Enum enuOffsetUnit
        enuOffsetUnitNone = 0
        enuOffsetUnitATR = 1
        enuOffsetUnitPercent = 2
        enuOffsetUnitPoints = 3
        enuOffsetVirtualLevel = 4
    End Enum

    ''' <summary>
    ''' As with IOption, Clone gives back an IOrder, while CopyProperties fills this existing
    ''' instance from oOrderSource.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' ToBinary and FromBinary must handle the same fields in the same order and with the same
    ''' types, because the stream has no field markers.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ' Property Definitions.
    Property AccountName() As String                ' The Account name.
    Property Symbol() As String                     ' The underlying or future security's symbol.
    Property Country() As String                    ' The underlying or future security's country.
    Property Exchange() As String                   ' The underlying or future security's exchange.
    Property SymbolType() As enuSymbolType          ' The underlying or future security's type.

    ''' <summary>
    ''' For orders that are not options these repeat Symbol, Country, Exchange and SymbolType.
    ''' Underlyer matching can therefore read these four fields for every order.
    ''' </summary>
    Property UnderlyerSymbol() As String            ' For Option symbol type, the underlying security's symbol (otherwise, same as Symbol).
    Property UnderlyerCountry() As String           ' For Option symbol type, the underlying security's country (otherwise, same as Country).
    Property UnderlyerExchange() As String          ' For Option symbol type, the underlying security's exchange (otherwise, same as Exchange).
    Property UnderlyerSymbolType() As enuSymbolType ' For Option symbol type, the underlying security's type (otherwise, same as SymbolType).

    Property OptionContract() As IOption            ' The specific option contract for a stock option.

    Property Periodicity() As enuPeriodicity        ' Periodicity
    Property Compression() As Short                 ' Compression.

    Property PriceFactor() As Double                ' The expected price for the order.

    Property Margin() As Double                     ' The margin cost of the order.
    Property Acknowledged() As Boolean              ' Indicates whether the order has been acknowledged.
    Property Submitted() As Boolean                 ' Indicates whether the order has been submitted.
    Property BarSubmittedDate() As Date             ' The order was submitted at onnext bar with this date
    Property BarExecutedDate() As Date              ' The order was executed at this bar

    Property OrderClass() As enuOrderClass          ' The order class.
    Property OrderAction() As enuOrderAction        ' The order action.
    Property ExecutionDate() As Date                ' The order's execution date
    Property ExecutionPrice() As Double             ' The price for which last portion of the order got filled

    Property OrderEvent() As enuOrderEvent          ' Order Event.
    Property OrderDate() As Date                    ' Order's date when it was submitted or acknowleged
    ''' <summary>
    ''' IOrderCollection.AddOrder takes its key as a separate argument, so nothing in that
    ''' signature ties the key to this property.
    ''' </summary>
    Property OrderNumber() As String                ' Order's number as was assigned by broker
    Property OrderType() As enuOrderType            ' Type of Order.
    Property LastPrice() As Double                  ' Price on the stock by the time order was submitted or acknowleged
    Property Commission() As Double                 ' Commission for the order
    Property TrailOffset() As Double                ' Offset in Points for the underlier trading price to download or upload this order
    ''' <summary>
    ''' Quantities are Single, so whole counts are exact only up to 16,777,216.
    ''' </summary>
    Property Quantity() As Single                   ' The number of shares or contracts.
    Property QuantityFilledLast() As Single         ' Quantity from the last fill.
    Property QuantityFilled() As Single             ' Quanitty filled
    Property QuantityRemaining() As Single          ' Quantity remaining.
    Property QuantityInPosition() As Single         ' Quantity in the Position associated with the order.
    Property Replaceable() As Boolean               ' Indicates whether the Broker API allows this order to be replaced, instead of being cancelled

    Property Route() As String                      ' Route as used by brokers
    Property LimitPrice() As Double                 ' Limit Price.
    Property StopPrice() As Double                  ' Stop Price.
    Property StopLossType() As Boolean              ' Stop Loss by OV
    Property TimeInForce() As enuTimeInForce        ' Time-In-Force
    Property TimeLimit() As Integer                 ' Time limit on the order
    Property OrderAtTime() As Date                  ' Current Bar's date
    ''' <summary>
    ''' IOrderCollection.OrderByToken looks orders up by this value.
    ''' </summary>
    Property Token() As String                      ' Token for symbol
    Property Message() As String                    ' Last message coming from broker
End Interface

'IOrderCollection manages a list of orders, both Executed and Pending.
<Guid("EF7E1EA1-CBC8-4CDF-A4C9-CFF9B302C523")>
Public Interface IOrderCollection

    ' Clears all orders from the collection.
    Sub ClearOrders()

    ' Removes a single order from the collection, given a key.
    Sub RemoveOrder(ByVal sOrderNumber As String)

    ' Tests the existence of a order in the collection and returns
    ' True if the order exists, else returns False, given its key.
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean

    ' Tests the existence of at least one order in the collection and returns True 
    ' if the order exists and matches the account, symbol, country, exchange 
    ' and symbol type, else returns False, given:
    '     sAccountName - The Account name.
    '     sSymbol      - The symbol of the Security.
    '     sCountry     - The country of the Security.
    '     sExchange    - The exchange of the Security.
    '     nSymbolType  - The type of the Security.
    Function ContainsOrders(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As Boolean

    ' Tests the existence of at least one order in the collection and returns True 
    ' if the order exists and matches the account, underlyer's symbol, country, exchange 
    ' and symbol type, else returns False, given:
    '     sAccountName - The Account name.
    '     sSymbol      - The symbol of the Security.
    '     sCountry     - The country of the Security.
    '     sExchange    - The exchange of the Security.
    '     nSymbolType  - The type of the Security.
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nSymbolType As enuSymbolType) As Boolean

    ' Wraps Item(String)
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    ' Returns all orders in the collection by account.
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)

    ' Returns the Order that matches the trading token
    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    ' Returns all the matching orders by account and symbol.
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ' Returns all the matching pending orders by account and underlyer's symbol.
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

    ' Returns all the pending orders by account and underlyer's symbol.
    Function OrdersByUnderlyer(ByVal sAccountName As String, _
                               ByVal sSymbol As String, _
                               ByVal sCountry As String, _
                               ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ' Returns all the executed orders by account and underlyer's symbol.
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nSymbolType As enuSymbolType, _
                                       ByVal dStartDate As Date) As List(Of IOrder)

    ' Returns a list of the matching orders by account and symbol, given the Account, Country and Exchange of the underlying stock.
    Function OrdersVB6(ByVal sAccountName As String, _
                       ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByRef aoOrders() As IOrder) As Integer

    ' Return all different symbols on passed in account which are in pending or executed collection
    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, _
                        ByRef asCountries() As String, _
                        ByRef asExchanges() As String, _
                        ByRef anSymbolTypes() As enuSymbolType) As Integer

    '                        C L A S S   P R O P E R T I E S                      *

    ' Returns the specific Pending Order in the collection, given the index or key.
    Default Property [Order](ByVal sOrderNumber As String) As IOrder
    ''' <summary>
    ''' Whether this List is the collection's own storage or a copy is up to the implementation.
    ''' Change the collection through AddOrder and RemoveOrder.
    ''' </summary>
    ReadOnly Property Orders() As List(Of IOrder)

    ' Returns the number of the orders in the collection.
    ReadOnly Property NumOrders() As Integer
End Interface

' IOrderHistoryList
<Guid("418B45BB-D3F3-4BEE-B984-84FD10184255")>
Public Interface IOrderHistoryList

    ' Clears all executed orders from the collection.
    Sub ClearOrders()

    ' Adds an order to the History list
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer

    ' Removes an executed order from the collection, given an IOrder.
    Sub RemoveOrder(ByVal oOrderHist As IOrder)

    ' Removes an executed order from the collection, given the index.
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    ' Returns the index of the specific order, given an IOrder.
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    ' Returns the Order that matches the order number
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    ' Returns all orders in the collection by account.
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    '                        C L A S S   P R O P E R T I E S                     *

    ' Returns the specific executed order in the collection, given the index or key.
    Default Property [Order](ByVal nIndex As Integer) As IOrder
    ''' <summary>
    ''' This list is addressed by index, through Order(nIndex) and RemoveOrderAt, not by
    ''' IOrderCollection's order-number key. GetOrderByNumber searches by number. Change it
    ''' through AddOrder and the Remove methods, not through this List.
    ''' </summary>
    ReadOnly Property Orders() As List(Of IOrder)

    ' Returns the number of the executed orders in the collection.
    ReadOnly Property NumOrders() As Integer
End Interface

Public Interface IOrderClassInfo
    Property LegID() As Integer                 ' Leg number for this Class of order in case of Spread
    Property OrderClass() As IOrder.enuOrderClass   ' Class of order
    Property OptionExpiration() As Integer      ' 0 = Front month, next month, etc.
    Property OptionITM() As Boolean             ' True = ITM, False = OTM
    Property OptionOffsetAmount() As Single     ' In terms of OptionOffset
    Property OptionRoll() As Integer            ' Roll to #

    Property OptionContract() As IOption        ' A specific option to be used for this order Class
    Property QuantityPercent() As Single        ' Percentage of the total quantity that goes on this order  Class

    Property IsLong() As Boolean                ' Indicates if this leg is Long (True) or Short (False)
    Property IsLeg() As Boolean                 ' Indicates if this is a Leg in spread (True) or a single entity (False)
End Interface
