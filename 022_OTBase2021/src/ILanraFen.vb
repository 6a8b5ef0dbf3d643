' Declares the contract for list, scan and fundamentals data tied to a DAO profile database.
' Initialize takes the profile database path, a symbol type and a maintenance flag, and
' IsInitialized is exposed beside it. The SQL getters return query text as a String instead of
' running it. The list, ETF and fundamentals calls return values directly or write them into ByRef
' arguments.
Imports dao
Imports System.Collections.Generic
<System.Runtime.InteropServices.Guid("637C0035-24ED-47A4-A2BB-3B24CE84809F")> _
Public Interface ILanraFen
    ReadOnly Property IsInitialized() As Boolean
    Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetPositionsAnalyzedSQL() As String
    ''' <summary>
    ''' Besides the returned String, bStaticList and bListExists are ByRef, so the call writes two
    ''' flags back to the caller. Pass variables to receive them.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String
    ReadOnly Property ETFDataReady() As Boolean
    ''' <summary>
    ''' Both arrays are ByRef, so the implementer can ReDim and fill them. The Integer result comes
    ''' back beside the two parallel ID and name arrays.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer
    ''' <summary>
    ''' The dates array and nNumRec are passed separately, so the count can differ from the array
    ''' length. GetFundamentalsDate below takes the same seven arguments but returns Date values
    ''' instead of Single.
    ''' </summary>
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()
    Function ListIdFromListName(ByVal sListName As String) As String
    Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As List(Of ILanraFenList)
    Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, ByRef dActualStartDate As Date)
    Function GetLastEdited(ByVal sListId As String) As Date
    Function GetZacksRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single
    Function GetZacksIndustryRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single
End Interface
