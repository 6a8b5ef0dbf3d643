''' <summary>
''' Declares the contract for a market data store: lifetime calls, capability queries, symbol and
''' path mapping, bar loading and saving, deletion, and listing of countries, lists and symbols. Bar
''' data moves as parallel arrays of dates and open, high, low, close, volume and open interest
''' values. These arrays are passed ByRef, so the implementation can allocate, fill or replace them
''' and hand them back to the caller. The fixed Guid gives the interface a stable COM identity that
''' COM clients bind to.
''' </summary>
<System.Runtime.InteropServices.Guid("FA720AE5-3936-4EB1-B9E9-F7EBCAC086A3")> _
Public Interface INSLoadSave

    ' Lifetime
    Sub Initialize()
    Sub Terminate()

    ' International data vendor name
    ReadOnly Property VendorName() As String

    ' Database characteristics
    ReadOnly Property [ReadOnly]() As Boolean 'This is a reserved word used for something else in COM
    ReadOnly Property DirectoryBased() As Boolean
    ''' <summary>
    ''' Default property with parameters, so a caller can write oStore(nSymbolType, bFuzzyAnswer)
    ''' without naming IsInstalled; a VB default property must take at least one parameter.
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean

    ''' <summary>
    ''' Returns a vendor-specific symbol string built from the same identifying values (symbol,
    ''' country, exchange, symbol type) that LoadData and SaveData take.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String,
                        ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function ValidPath(ByVal sPath As String) As Boolean
    ''' <summary>
    ''' Read-only property with parameters, so it is read like a function call; besides the
    ''' identifying values and path, it takes periodicity and compression, so the resulting path can
    ''' differ for each of them.
    ''' </summary>
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                               ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ' Data retrieval and update
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode,
                        ByVal lMaxNumRec As Integer, ByVal dMarketDate As DateTime, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                        ByRef adDate() As DateTime,
                        ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                        ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As DateTime) As Integer

    ''' <summary>
    ''' The bar arrays are inputs here yet declared ByRef, which lets the implementation replace the
    ''' caller's array references, so callers should not assume their arrays are unchanged after the
    ''' call.
    ''' </summary>
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode,
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer,
                        ByRef adDate() As DateTime,
                        ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                        ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer

    ''' <summary>
    ''' Takes the same identifying values, path, profile mode, periodicity and compression as
    ''' LoadData, so it can address the same stored series.
    ''' </summary>
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity,
                        ByVal nCompression As Short, ByVal bRefresh As Boolean)
    ''' <summary>
    ''' Takes only a profile mode, with no symbol or path, so what gets removed is decided by the
    ''' implementation for that mode.
    ''' </summary>
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)

    ' Data vendor maintenance
    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)
    ''' <summary>
    ''' The count comes back ByRef separately from the array, so callers read entries by that count
    ''' rather than relying on the array bounds.
    ''' </summary>
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' asCaption and anType carry one entry per field, nNumFields gives the field count and
    ''' lNumSymbols the symbol count for the two-dimensional avInfo.
    ''' </summary>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short,
                   ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)
    ''' <summary>
    ''' Fills the TypeSymbolInfo structure ByRef and reports success as Boolean, so a caller checks
    ''' the result before using tSymbolInfo.
    ''' </summary>
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Returns another INSLoadSave chosen by format name, so a caller can switch to a different
    ''' store through this same interface.
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave

End Interface
