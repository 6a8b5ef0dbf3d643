' Declares a COM-registered interface that returns SQL strings and a list filter, exposes an ETF
' readiness flag, and fills ETF family and category lookups.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

<Guid("59A03B67-39B9-4258-A59C-EBB86E67B9A9")> _
Public Interface ILanraFen
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetPositionsAnalyzedSQL() As String
    
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String


    ReadOnly Property ETFDataReady() As Boolean

    ''' <summary>
    ''' Fills ID and name arrays passed ByRef, so the callee can reassign or resize them, and
    ''' returns an Integer alongside; GetETFCategories has the same shape.
    ''' </summary>
    Function GetETFFamilies( _
            ByRef anETFFamilyIDs() As Integer, _
            ByRef asETFFamilyNames() As String _
        ) As Integer

    Function GetETFCategories( _
            ByRef anETFCategoryIDs() As Integer, _
            ByRef asETFCategoryNames() As String _
        ) As Integer
End Interface
