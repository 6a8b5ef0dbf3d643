' Declares the COM contract for a market-data source that loads, saves and deletes price bars for
' a symbol. A symbol is addressed by symbol, country, exchange, type, path, periodicity and
' compression. Bar data travels as parallel ByRef date, open, high, low, close, volume and
' open-interest arrays. Other members map symbols to vendor strings, resolve paths and enumerate
' countries, lists and symbols. GetOtherFormat returns another INSLoadSave, so callers can switch
' formats through this same interface.
Imports System.Runtime.InteropServices
''' <summary>
''' COM identity of the interface; clients depend on this GUID and on member order.
''' </summary>
<Guid("CDB1F672-419C-4000-81FB-958C3750EA9B")> _
Public Interface INSLoadSave
   '// Methods used for initializing, terminating, and getting information about the object.
   
   Overloads Sub Initialize()
   Overloads Sub Terminate()
   
   Overloads ReadOnly Property VendorName() As String
   Overloads ReadOnly Property [ReadOnly]() As Boolean
   Overloads ReadOnly Property DirectoryBased() As Boolean
   ''' <summary>
   ''' Being Default, this parameterised property can be read as obj(nSymbolType, bFuzzyAnswer)
   ''' without naming it.
   ''' </summary>
   Default Overloads ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean
   
   'Recieve the vendor symbol from an OT symbol and vice versa
   Overloads Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
   Overloads Function ValidPath(ByVal sPath As String) As Boolean
   ''' <summary>
   ''' Uses the same symbol identity as LoadData plus periodicity and compression.
   ''' </summary>
   Overloads ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
   
   'Methods used to retrieve and export data.
   Overloads Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As System.DateTime, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer
   ''' <summary>
   ''' Passes the arrays ByRef even though they carry data to write; the record count, append flag
   ''' and nBarsSaved are passed apart from the array lengths.
   ''' </summary>
   Overloads Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As System.DateTime, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer
   ''' <summary>
   ''' Addresses a symbol the same way SaveData does, plus a bRefresh flag.
   ''' </summary>
   Overloads Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)
   Overloads Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)
   
   'Methods used to get a list of symbols
   Overloads Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)
   Overloads Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
   ''' <summary>
   ''' Counts come back in lNumSymbols and nNumFields, alongside captions, field types and the
   ''' two-dimensional avInfo grid.
   ''' </summary>
   Overloads Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)
   
   'The one method that is used to retrieve information for a specific symbol
   Overloads Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean
   
   'Method used to read all of the data from a backdata file
   Overloads Sub Refresh(ByVal nSymbolType As enuSymbolType)
   ''' <summary>
   ''' Returns another object of this interface type, chosen by the format name string.
   ''' </summary>
   Overloads Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave
   
End Interface
