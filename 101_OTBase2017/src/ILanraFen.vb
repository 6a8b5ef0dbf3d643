' Declares a COM-visible contract, with its identity fixed by the GuidAttribute, for a list
' service. Callers set it up through Initialize with a profile database path, a symbol type and a
' maintenance flag, and can check IsInitialized. It returns SQL text for analyzed static lists,
' scan lists and positions, resolves list filters and IDs, reads ETF families and categories, and
' fetches fundamental values per date.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<GuidAttribute("ABE2651F-C4BB-413D-AF26-F86035BDCAA1")> _
Public Interface ILanraFen

    ReadOnly Property IsInitialized() As Boolean
    Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)

    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetPositionsAnalyzedSQL() As String
    ''' <summary>
    ''' bStaticList and bListExists are ByRef, so an implementation reports back what kind of list
    ''' the ID names, and whether it exists, next to the returned filter string.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String
    ReadOnly Property ETFDataReady() As Boolean
    ''' <summary>
    ''' Returns an Integer and fills two ByRef arrays, one of IDs and one of names; GetETFCategories
    ''' has the same shape.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

    ''' <summary>
    ''' Takes the same arguments as GetFundamentalsDate but returns Single values where that method
    ''' returns Date values.
    ''' </summary>
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

    Function ListIdFromListName(ByVal sListName As String) As String

    Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As List(Of ILanraFenList)


End Interface
