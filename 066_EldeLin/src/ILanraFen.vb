' Declares the symbol-list service for a profile database. It covers analysis SQL for static and
' scan lists and positions, list lookup by ID, family and category lookups, and historical
' fundamentals and rankings. Initialize takes the profile database path, a symbol type and a
' maintenance flag, and IsInitialized exposes whether that has happened. Lists are addressed by
' string IDs: ListIdFromListName turns a name into an ID that GetListFilter, GetLanraFenList,
' GetLastEdited and RunScanDynamically accept.
Imports System.Runtime.InteropServices
<Guid("73423160-1433-4A3E-A9AB-6095ABEC0C4A")> _
Public Interface ILanraFen
   
    
    ReadOnly Property IsInitialized() As Boolean

    Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)

    'Static List Analysis
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

    'OmniScan List Analysis
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

    'positions Analysis
    Function GetPositionsAnalyzedSQL() As String

    ''' <summary>
    ''' Besides the filter string, the two ByRef Booleans report whether the list is static and
    ''' whether it exists, so a caller can tell a missing list from an empty filter.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ReadOnly Property ETFDataReady() As Boolean

    ''' <summary>
    ''' IDs and names come back through two ByRef arrays, which lets the callee allocate or resize
    ''' them, next to an Integer result.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs As Integer(), ByRef asETFFamilyNames As String()) As Integer
    Function GetETFCategories(ByRef anETFCategoryIDs As Integer(), ByRef asETFCategoryNames As String()) As Integer
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, _
                               ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single()
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, _
                            ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

    Function ListIdFromListName(ByVal sListName As String) As String
    Function GetLanraFenLists(bSelectedOnly As Boolean) As List(Of ILanraFenList)
    Function GetLanraFenList(ByVal sListId As String) As ILanraFenList
    ''' <summary>
    ''' dActualStartDate is ByRef, so the run can report a start date that differs from the
    ''' dStartDate passed in.
    ''' </summary>
    Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, ByRef dActualStartDate As Date)
    Function GetLastEdited(ByVal sListId As String) As Date
    Function GetZacksRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single
    Function GetZacksIndustryRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single

End Interface
