Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. The SQL getters take an open DAO Database for
''' the profile. GetListFilter returns bStaticList and bListExists through ByRef parameters
''' alongside the filter text. The ETF getters return a count and fill two parallel arrays, one
''' for the IDs and one for the names.
''' </summary>
<Guid("42F71552-C05C-44E0-854D-27106976595D")>
Public Interface ILanraFen
    ' Returns the SQL for the analyzed static lists, given the profile database.
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

    ' Returns the SQL for the analyzed scan lists, given the profile database.
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

    ' Returns the SQL for the analyzed positions.
    Function GetPositionsAnalyzedSQL() As String

    ' Returns the filter for the given list.
    Function GetListFilter(ByVal sListID As String, _
                           ByVal bAnalyzedOnly As Boolean, _
                           ByRef bStaticList As Boolean, _
                           ByRef bListExists As Boolean) As String

    ' Indicates whether the ETF data is ready.
    ReadOnly Property ETFDataReady() As Boolean

    ' Returns the number of ETF families.
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, _
                            ByRef asETFFamilyNames() As String) As Integer

    ' Returns the number of ETF categories.
    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, _
                              ByRef asETFCategoryNames() As String) As Integer
End Interface
