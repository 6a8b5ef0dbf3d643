' Declares a COM-identified contract for a data source that loads and saves series of dates with
' open, high, low, close, volume and open-interest values. The series are keyed by symbol,
' country, exchange, symbol type, path, periodicity and compression. The same keys recur in
' loading, saving, deleting and path lookup, so an implementation must interpret them the same way
' in each.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("C093813B-61AF-4BEB-906A-C3E5C2EBD8B3")>
Public Interface INSLoadSave

    Sub Initialize()
    Sub Terminate()

    ReadOnly Property VendorName() As String
    ReadOnly Property [ReadOnly]() As Boolean
    ReadOnly Property DirectoryBased() As Boolean
    ''' <summary>
    ''' A Default property must take parameters. This one lets callers index the object directly
    ''' with a symbol type and a fuzzy-answer flag.
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    Function ValidPath(ByVal sPath As String) As Boolean
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' The seven result arrays and dLastUpdated are all ByRef, so the implementation may allocate
    ''' or resize them and the caller receives the new arrays. The Integer return is the only
    ''' summary value.
    ''' </summary>
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer

    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)

    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' Field data comes back in a two-dimensional Object array, with captions and field types in
    ''' parallel one-dimensional arrays and the counts as ByRef outputs.
    ''' </summary>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns another INSLoadSave chosen by format name, so one implementation can hand callers a
    ''' different one.
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave

End Interface
