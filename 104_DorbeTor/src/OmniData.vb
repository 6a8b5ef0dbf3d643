' Declares the COM-visible contracts for list lookups, fundamentals, vendor downloads and batch
' database updates; the fixed Guid on each interface gives it a stable identity for COM callers.
' ILanraFenList describes one list and hands back its symbols, and ILanraFen resolves list names
' to Ids, builds SQL filter text, returns ILanraFenList objects, and serves fundamentals and ETF
' groupings once Initialize has been given a profile database and symbol type. IOmniDataDownload
' wraps a vendor session through Initialize, Connect and Disconnect, reporting Busy and Connected
' around its quote, history and option chain calls. IOmniDataBatchDownload drives whole-database
' downloads, deletions and status checks.
Option Explicit On

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>
''' One list as seen by callers. Name, Id and Script are all settable here, so nothing in the
''' contract stops a caller from renaming a list or changing its Id.
''' </summary>
<Guid("6F2647A5-4252-49D8-A8F3-3041BE1F221F")> _
Public Interface ILanraFenList
    Property Name() As String
    ''' <summary>
    ''' The Id form is the key taken by GetListFilter and GetLanraFenList, and ListIdFromListName
    ''' produces it from a Name.
    ''' </summary>
    Property Id() As String
    Property Script() As String

    'NOTE: Same order as in MainApp.OT.Lists.enuListType
    <Guid("1564BF7A-1CF4-4B1B-8038-565662F86420")> _
    Enum enuListType

        ''' <summary>
        ''' Only the first member has an explicit value and the rest count up by one, so
        ''' enuCustomList is 1, enuStaticSymbolList is 3 and enuOmniVest is 6. Inserting or
        ''' reordering a member shifts every later value, which breaks the match with the other
        ''' enumeration noted above and any list type stored as a number.
        ''' </summary>
        enuSystemList = 0
        enuCustomList
        enuIndustryGroupList
        enuStaticSymbolList
        enuCustomGroup
        enuPairTrader
        enuOmniVest
    End Enum

    ''' <summary>
    ''' ListType is settable, while the classification flags further down are read-only.
    ''' </summary>
    Property ListType() As enuListType



    ''' <summary>
    ''' The only settable flag on the list. Every other Is* member is read-only.
    ''' </summary>
    Property IsAlwaysAnalyzed() As Boolean


    ''' <summary>
    ''' These read-only flags sit beside ListType, but the interface does not tie them to it. Any
    ''' link between a flag and a list type comes from the implementation alone.
    ''' </summary>
    ReadOnly Property IsPureTechnical() As Boolean
    ReadOnly Property IsStatic() As Boolean
    ReadOnly Property IsOmniVest() As Boolean
    ReadOnly Property IsIndustryGroup() As Boolean
    ReadOnly Property IsCustomGroup() As Boolean
    ReadOnly Property IsPairTrader() As Boolean
    ReadOnly Property LastCalculated() As Date

    ''' <summary>
    ''' Fills atSymbols by reference and passes the count back separately in nNumSymbols. Use that
    ''' count, not the array length, as the loop bound. bTopMembersOnly has no ByVal keyword, but
    ''' VB.NET passes it by value anyway.
    ''' </summary>
    Function GetSymbols(ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer, bTopMembersOnly As Boolean) As Boolean
End Interface


''' <summary>
''' Entry point for list and fundamentals services. IsInitialized lets a caller check whether
''' Initialize has already run before it calls anything else.
''' </summary>
<Guid("0B2C0F17-DAD9-41B3-8BE6-B12F8C23A90C")> _
Public Interface ILanraFen
    ReadOnly Property IsInitialized() As Boolean
    ''' <summary>
    ''' bMaintenance is passed straight through with the profile database path and symbol type.
    ''' Nothing here shows any call that refuses to run before Initialize.
    ''' </summary>
    Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)


    ''' <summary>
    ''' The two list variants need an open DAO database from the caller, but the positions variant
    ''' takes none. All three return SQL text rather than running a query.
    ''' </summary>
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
    Function GetPositionsAnalyzedSQL() As String

    ''' <summary>
    ''' Returns filter text and reports two facts back through ByRef flags. Check bListExists before
    ''' you trust the returned string, because an unknown Id still produces a result.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ''' <summary>
    ''' Read-only readiness flag for ETF data, exposed next to the ETF family and category calls.
    ''' Each of those calls fills an ID array and a name array by reference and also returns an
    ''' Integer.
    ''' </summary>
    ReadOnly Property ETFDataReady() As Boolean

    'Adding API for retrieval of ETF Families
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
    'Adding API for retrieval of ETF Categories
    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

    ' one function to retreive all fundamental values for dates specified on a stock
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal nFundamental As enuFundamentalHistoricalField, _
                                  ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single()

    ''' <summary>
    ''' Takes the same inputs as GetFundamentalsSingle minus nQuartersBack, but returns a Date array
    ''' rather than values. nNumRec travels beside adDates as its record count.
    ''' </summary>
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, _
                                ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

    ''' <summary>
    ''' Turns a list name into the Id form taken by GetListFilter and GetLanraFenList.
    ''' </summary>
    Function ListIdFromListName(ByVal sListName As String) As String

    ''' <summary>
    ''' bSelectedOnly narrows the result. GetLanraFenList below fetches a single list by Id.
    ''' </summary>
    Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As List(Of ILanraFenList)
    ''' <summary>
    ''' Single-list lookup by the Id form. GetLanraFenLists returns a generic List, so callers can
    ''' enumerate or index the result directly.
    ''' </summary>
    Function GetLanraFenList(ByVal sListId As String) As ILanraFenList
End Interface

''' <summary>
''' Vendor download session. Credentials, timeout and retry counts go in through Initialize as Short
''' values, then Connect opens the session and reports success as a Boolean.
''' </summary>
<Guid("4760EA0B-317E-407A-9BC4-34E333D50CB1")> _
Public Interface IOmniDataDownload
    ''' <summary>
    ''' Busy and Connected are read-only, so only the implementation changes them.
    ''' </summary>
    ReadOnly Property Busy() As Boolean
    'overall initialization
    Sub Initialize(ByVal sUser As String,
                    ByVal sPassword As String,
                    ByVal nTimeOut As Short,
                    ByVal nReTries As Short,
                    ByVal nLoginRetries As Short)
    ''' <summary>
    ''' Returns False instead of raising when the connection cannot be made, so callers must test
    ''' the result.
    ''' </summary>
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' The method name is spelled as declared here. nNumRecs is a Short, so one call can report at
    ''' most 32,767 records, while DownloadOptionableHistory uses an Integer count. The seven price
    ''' arrays come back by reference, one entry per record.
    ''' </summary>
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal dStartDate As Date, ByVal dEndDate As Date, _
                            ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' A batch form of DownloadQuote. Index i of every array refers to the same symbol, and
    ''' nNumSymbols, a Short, gives how many entries are in use. abArrSuccess reports each symbol
    ''' separately, so a True overall result does not mean every quote arrived.
    ''' </summary>
    Function DownloadQuotes(ByVal nNumSymbols As Short, _
                            ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                            ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single, ByRef afBid() As Single, _
                            ByRef afAsk() As Single) As Boolean

    ''' <summary>
    ''' Single-symbol form of DownloadQuotes. Every price field, including bid and ask, comes back
    ''' through its own ByRef Single.
    ''' </summary>
    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, _
                            ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, _
                            ByRef fAsk As Single) As Boolean


    ''' <summary>
    ''' History for option modeling comes back as an array of records with an Integer count, not as
    ''' parallel arrays.
    ''' </summary>
    Function DownloadOptionableHistory(ByVal sSymbol As String,
                                        ByVal sCountry As String,
                                        ByVal sExchange As String,
                                        ByVal nType As enuSymbolType,
                                        ByVal dStartDate As Date,
                                        ByVal dEndDate As Date,
                                        ByRef nNumRecs As Integer,
                                        ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

    ''' <summary>
    ''' The chain is the return value. The market date, last update time, call and put parameter
    ''' records, underlying price and interest rate all come back through ByRef arguments in the
    ''' same call.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String,
                                            ByVal sCountry As String,
                                            ByVal sExchange As String,
                                            ByVal nSymbolType As enuSymbolType,
                                            ByRef dMarketDate As Date,
                                            ByRef dLastUpdated As Date,
                                            ByRef tCallParams As TypeIVParamsDouble,
                                            ByRef tPutParams As TypeIVParamsDouble,
                                            ByRef fUnderlyingPrice As Single,
                                            ByRef fInterestRate As Single) As IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' Read-only flag reported by the vendor. The property name is spelled as declared here.
    ''' </summary>
    ReadOnly Property QuotesSeperate() As Boolean

    ''' <summary>
    ''' Maps a symbol and exchange to the vendor's own symbol text for the given symbol type.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface

''' <summary>
''' Drives bulk database work. Initialize takes the data path, credentials and maintenance flag,
''' InitializeSymbolType narrows to one symbol type, and Terminate and WaitOpenObjectsFinished
''' handle teardown.
''' </summary>
<Guid("DF7ACE9B-DD31-42E2-B162-52CD35975C51")> _
Public Interface IOmniDataBatchDownload
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean
    ''' <summary>
    ''' Takes a data path as well as the login, unlike IOmniDataDownload.Initialize, which takes
    ''' timeouts and retries instead.
    ''' </summary>
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
    'initialize on symboltype of current
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

    'check status of Fundamentals  or other updates
    'also put up archive prompt if necessary
    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
    ''' <summary>
    ''' Teardown counterpart to Initialize.
    ''' </summary>
    Sub Terminate()
    'reinitialize downloading items
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Takes an ini file path rather than reading stored settings from Initialize.
    ''' </summary>
    Sub EditSettings(ByVal sIniPath As String)

    'Download one Symbol functions
    '---------------------------------------------------------------------------------
    ' Download Singleton Symbol
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' nNumSymbolTypes gives how many entries of anSymbolType are used. abSymbolsDBUpdated and
    ''' abFieldsListUpdated come back by reference, separate from the overall Boolean, and
    ''' nWndParent is an Integer window handle.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer,
                            ByVal bSilent As Boolean,
                            ByRef anSymbolType() As enuSymbolType,
                                                    ByVal nNumSymbolTypes As Integer,
                            ByVal bData As Boolean,
                            ByVal sSubscriptionsToUpdate As String,
                            ByVal bAnalyzeSymbolLists As Boolean,
                            ByVal bSelectedScansOnly As Boolean,
                            ByVal bMoveToLeftOfFL As Boolean,
                            ByRef abSymbolsDBUpdated() As Boolean,
                            ByRef abFieldsListUpdated() As Boolean) As Boolean

    ''' <summary>
    ''' Three deletion scopes share the symbol key: all data, data after dDeleteAfterDate, or the
    ''' last nNumBarsToDelete bars.
    ''' </summary>
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType) As Boolean
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

    ''' <summary>
    ''' Get the date that the quotes were last downloaded prior to Symbol type
    ''' </summary>
    ''' <param name="sCountry">ISO Country of quotes</param>
    ''' <param name="nSymbolType">Symbol type of quotes</param>
    ''' <returns>Date that symbol type of country was last updated</returns>
    ''' <remarks></remarks>
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Get the date that the subscriptions were last downloaded
    ''' </summary>
    ''' <param name="sCountry">ISO Country of quotes</param>
    ''' <param name="nSymbolType">Symbol type of quotes</param>
    ''' <returns>Date that subscriptions for symbol type of country was updated</returns>
    ''' <remarks></remarks>
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    'Get optionable state
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean
    ''' <summary>
    ''' A blocking wait, with no arguments and no result.
    ''' </summary>
    Sub WaitOpenObjectsFinished()
    ''' <summary>
    ''' bForce and a single symbol are passed together. Nothing in the signature shows how an empty
    ''' symbol is handled.
    ''' </summary>
    Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)
    Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function IsInstalled() As Boolean
    Sub SetFLSymbolsOnly()
End Interface
