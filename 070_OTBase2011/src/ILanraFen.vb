'	Access to scan lists.
<System.Runtime.InteropServices.Guid("DC1452AE-CD33-471E-9105-FDB25226CFA4")> _
Public Interface ILanraFen

   ''' <summary>
   ''' Get the SQL of the analyzed static lists.
   ''' </summary>
   Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

   ''' <summary>
   ''' Get the SQL of the analyzed scan lists.
   ''' </summary>
   Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

   ''' <summary>
   ''' Get the SQL of the analyzed positions.
   ''' </summary>
   Function GetPositionsAnalyzedSQL() As String

   ''' <summary>
   ''' Get the filter of a list.
   ''' </summary>
   Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

   ''' <summary>
   ''' Get whether the ETF data is ready.
   ''' </summary>
   ReadOnly Property ETFDataReady() As Boolean

   ''' <summary>
   ''' Get the ETF families.
   ''' </summary>
   Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer

   ''' <summary>
   ''' Get the ETF categories.
   ''' </summary>
   Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

End Interface
