Option Explicit On

Imports System.Runtime.InteropServices
Imports dao

'*****************************************************************************
'Interface ILanraFen
'*****************************************************************************
<Guid("9ECA11A9-ECF5-4100-8D86-1B2EAF08A6CC")>
Public Interface ILanraFen

  ReadOnly Property IsInitialized() As Boolean
  Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)

  ''' <summary>
  ''' These two take an open DAO Database from the caller, while GetPositionsAnalyzedSQL takes
  ''' nothing.
  ''' </summary>
  Function GetStaticListsAnalyzedSQL(ByVal dbProfile As Database) As String
  Function GetScanListsAnalyzedSQL(ByVal dbProfile As Database) As String
  Function GetPositionsAnalyzedSQL() As String

  ''' <summary>
  ''' The filter is the return value. bStaticList and bListExists are ByRef flags set alongside it.
  ''' </summary>
  Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String
  ReadOnly Property ETFDataReady() As Boolean
  Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
  Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

  ''' <summary>
  ''' Both fundamentals calls take the dates as an array plus an explicit nNumRec, and return an
  ''' array of Single or Date.
  ''' </summary>
  Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                                 ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()

  Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                               ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

  ''' <summary>
  ''' returns a list's GUID based on the list's name passed in
  ''' </summary>
  ''' <param name="sListName">name of the list you need the ID for.</param>
  ''' <returns>The list's GUID</returns>
  ''' <remarks></remarks>
  Function ListIdFromListName(ByVal sListName As String) As String

  ''' <summary>
  ''' Returns a collection of OmniScan scans appropriate for OT's order entry window (top 10, top 20 and top 50) and the list IDs for all the
  ''' scans a user has in their fieldslist database.
  ''' </summary>
  ''' <param name="bSelectedOnly"></param>
  ''' <returns>A List of scans and their IDs</returns> 
  ''' <remarks></remarks>
  Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As System.Collections.Generic.List(Of ILanraFenList)


  ''' <summary>
  ''' Runs a scan on demand, return the count of times a scan "fired"
  ''' </summary>
  ''' <param name="sScanId">GUID of the scan to be run.</param>
  ''' <param name="dStartDate">Earliest date scan results are to be returned for.</param>
  ''' <param name="dEndDate">Latest date scan results are to be returned for.</param>
  ''' <param name="bFullRun"></param>
  ''' <param name="bCustomDates">Set to true if you need to use the dates provided, false if you want to use the last bool days from the profile last cycle date.</param> 
  ''' <param name="dActualStartDate"></param>
  ''' <remarks></remarks>
  Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean,
                         bCountsOnly As Boolean, ByRef dActualStartDate As Date)
  ''' <summary>
  ''' The list is identified by its ID string, the same kind of value ListIdFromListName returns.
  ''' </summary>
  Function GetLastEdited(ByVal sListId As String) As Date

End Interface
