Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes the COM identity. Keep it and the member order, because COM clients bind to both.
''' </summary>
<Guid("9A1A1B82-784B-4576-B404-A6A235D84A0D")>
Public Interface ILanraFen

    '-----------------------------------------------------------------------
    'GetStaticListsAnalyzedSQL
    '   Purpose: To get all the static lists analyzed or analyzing
    '------------------------------------------------------------------------
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

    '-----------------------------------------------------------------------
    'GetScanListsAnalyzedSQL
    '   Purpose: To get all the templated analyzed or analyzing
    '------------------------------------------------------------------------
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String

    '-----------------------------------------------------------------------
    'GetPositionsAnalyzedSQL
    '   Purpose: To get the richest / dominant positions for COT
    '------------------------------------------------------------------------
    Function GetPositionsAnalyzedSQL() As String

    ''' <summary>
    ''' Besides the returned filter text, bStaticList and bListExists are ByRef outputs. Read them
    ''' after the call, not before.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String
    ReadOnly Property ETFDataReady As Boolean
    ''' <summary>
    ''' Both arrays are ByRef, so the implementation can replace them. Use their lengths as they are
    ''' after the call.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs As Integer(), ByRef asETFFamilyNames As String()) As Integer
    Function GetETFCategories(ByRef anETFCategoryIDs As Integer(), ByRef asETFCategoryNames As String()) As Integer

End Interface
