' Contract that yields SQL text from a DAO Database, list filters, and ETF family and category
' ID/name pairs filled through ByRef arrays.
Imports System
Imports dao

<System.Runtime.InteropServices.Guid("CF68BEA2-EBE6-4900-A94B-7B9620C12864")> _
Public Interface ILanraFen
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As Database) As String

    Function GetScanListsAnalyzedSQL(ByVal dbProfile As Database) As String

    Function GetPositionsAnalyzedSQL() As String

    ''' <summary>
    ''' Besides the filter string, reports through ByRef flags whether the list exists and whether
    ''' it is static.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ReadOnly Property ETFDataReady() As Boolean

    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer

    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

End Interface
