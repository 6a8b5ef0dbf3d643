' Declares a COM-exposed contract for a list service over a profile database. It builds SQL text
' for analyzed lists and positions, resolves list filters and names, and returns ETF family and
' category tables. It also yields fundamental series aligned to a caller's dates. The SQL builders
' return strings rather than results, so the caller runs them against its own DAO.Database.
Imports System.Runtime.InteropServices

<Guid("CDDA1FE4-66C2-43A4-BA13-FD9D0844DF5F")> _
Public Interface ILanraFen
  ReadOnly Property IsInitialized() As Boolean

  Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)

  Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
  Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
  Function GetPositionsAnalyzedSQL() As String
  ''' <summary>
  ''' Besides the filter string, the two ByRef Booleans report back to the caller whether the list
  ''' exists and whether it is static.
  ''' </summary>
  Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

  ReadOnly Property ETFDataReady() As Boolean
  ''' <summary>
  ''' The Integer result comes alongside two ByRef arrays, so the callee can allocate or resize them
  ''' and the caller sees the new arrays.
  ''' </summary>
  Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
  Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

  Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
  Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

  Function ListIdFromListName(ByVal sListName As String) As String

  Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As List(Of ILanraFenList)
End Interface
