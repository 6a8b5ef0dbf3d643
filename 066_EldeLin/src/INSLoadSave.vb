' Defines the COM-visible contract that a data source implements to list, load, save and delete
' end-of-day price history, and the Guid attribute sets its COM interface ID. Bars move as seven
' parallel arrays passed ByRef: date, open, high, low, close, volume and open interest. Because
' they are ByRef, LoadData can size them for the caller, and SaveData receives the same set back.
' Throughout, a symbol is identified by symbol, country, exchange and enuSymbolType, while path,
' profile mode, periodicity and compression select the stored series.
Imports System.Runtime.InteropServices

''' <summary>
''' An interface for data handling (load and save)
''' Intended to be used with EOD data where the time component is a single date rather
''' than a number of milliseconds after midnight
'''</summary>
<Guid("20DC18B0-56B6-444B-8576-47B28409C2EB")>
Public Interface INSLoadSave

    ''' <summary>
    ''' Initialize and Terminate form a lifecycle pair, but the interface itself does not enforce
    ''' the order in which they are called.
    ''' </summary>
    Sub Initialize()

    Sub Terminate()

    ReadOnly Property VendorName() As String

    ''' <summary>
    ''' The brackets escape the ReadOnly keyword so that it can serve as a property name.
    ''' </summary>
    ReadOnly Property [ReadOnly]() As Boolean

    ReadOnly Property DirectoryBased() As Boolean

    ''' <summary>
    ''' Because this is the Default property, a caller reaches it by indexing the object directly
    ''' with a symbol type and a fuzzy-answer flag.
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    Function ValidPath(ByVal sPath As String) As Boolean

    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Returns an Integer and hands back the dates, prices, last-update date and start date through
    ''' ByRef parameters, while lMaxNumRec and dMarketDate go in by value.
    ''' </summary>
    Function LoadData(ByVal sSymbol As String,
                                ByVal sCountry As String,
                                ByVal sExchange As String,
                                ByVal nSymbolType As enuSymbolType,
                                ByVal sPath As String,
                                ByVal nProfileMode As enuProfileMode,
                                ByVal lMaxNumRec As Integer,
                                ByVal dMarketDate As Date,
                                ByVal nPeriodicity As enuPeriodicity,
                                ByVal nCompression As Short,
                      ByRef adDate() As Date,
                      ByRef afOpen() As Single,
                      ByRef afHigh() As Single,
                      ByRef afLow() As Single,
                      ByRef afClose() As Single,
                      ByRef afVolume() As Single,
                      ByRef afOpenInt() As Single,
                      ByRef dLastUpdated As Date,
                      ByRef dStartDateRequested As Date) As Integer

    ''' <summary>
    ''' Takes dStartDateRequested by value, where LoadData returns it ByRef, so the date a load
    ''' reports can be passed straight back on save; bAppend, lNumRec and nBarsSaved travel
    ''' alongside the arrays.
    ''' </summary>
    Function SaveData(ByVal sSymbol As String,
                        ByVal sCountry As String,
                        ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType,
                       ByVal sName As String,
                       ByVal sPath As String,
                       ByVal nProfileMode As enuProfileMode,
                       ByVal nPeriodicity As enuPeriodicity,
                       ByVal nCompression As Short,
                       ByVal bAppend As Boolean,
                       ByVal lNumRec As Integer,
                       ByRef adDate() As Date,
                       ByRef afOpen() As Single,
                       ByRef afHigh() As Single,
                       ByRef afLow() As Single,
                       ByRef afClose() As Single,
                       ByRef afVolume() As Single,
                       ByRef afOpenInt() As Single,
                       ByVal nBarsSaved As Integer,
                       ByVal dStartDateRequested As Date) As Integer

    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)

    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)

    ''' <summary>
    ''' The country count is a Short, while GetLists and GetSymbols report their counts as Integer.
    ''' </summary>
    Sub GetCountries(ByRef lNumCountries As Short,
                           ByRef asCountries() As String)

    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)

    ''' <summary>
    ''' Fills captions, field types and the two-dimensional Object array avInfo, with the counts
    ''' returned in lNumSymbols and nNumFields.
    ''' </summary>
    Sub GetSymbols(ByVal sList As String,
                            ByRef lNumSymbols As Integer,
                            ByRef nNumFields As Short,
                            ByRef asCaption() As String,
                            ByRef anType() As enuFieldType,
                            ByRef avInfo(,) As Object)


    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns another INSLoadSave chosen by format name, so one source can hand callers the
    ''' implementation for a different format.
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave

    Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
