Option Explicit On 
Option Strict On
#Region "  Standard information"
'System   : Nightshift Utilities Library
'Module   : INSLoadSave.vb
'Summary  : Interface to handle data save and load operations
#End Region

Imports System.Runtime.InteropServices

''' <summary>
''' Interface for vendor format (loadsave) classes used to read and write data stored in proprietary format.
''' </summary>
''' <remarks></remarks>
<Guid("428C4106-9610-44F4-8F31-C004286F33C1")> _
Public Interface INSLoadSave
    ''' <summary>
    ''' Initializes the data provider.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Initialize()
    ''' <summary>
    ''' Called before unload. Closes all databases.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Terminate()
    ''' <summary>
    ''' Name of the vendor in the format accepted by Nightshift software
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' Returns True if the format is not writable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property [ReadOnly]() As Boolean
    ''' <summary>
    ''' Returns True if the format is based on directory structure where symbol files are kept.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property DirectoryBased() As Boolean
    ''' <summary>
    ''' Returns True if data for this symbol type is available.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean
    ''' <summary>
    ''' Returns the data vendor symbol
    ''' </summary>
    ''' <param name="sOTSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sOTExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    ''' <summary>
    ''' Test if the directory or file exists.
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ValidPath(ByVal sPath As String) As Boolean
    ''' <summary>
    ''' Full path of the file that this symbol is stored in (could be just a directory name for others)
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="sPath"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, _
                               ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, _
                               ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Core read function, must be synchronized to avoid contention (e.g., optimization).
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="sPath"></param>
    ''' <param name="nProfileMode"></param>
    ''' <param name="lMaxNumRec"></param>
    ''' <param name="dMarketDate"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="adDate"></param>
    ''' <param name="afOpen"></param>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="afVolume"></param>
    ''' <param name="afOpenInt"></param>
    ''' <param name="dLastUpdated"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, _
                      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, _
                      ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, _
                       ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                       ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer

    ''' <summary>
    ''' The core save routine.  Should not be synchronized since we want different symbols being saved to run in parallel.
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="sName"></param>
    ''' <param name="sPath"></param>
    ''' <param name="nProfileMode"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="bAppend"></param>
    ''' <param name="lNumRec"></param>
    ''' <param name="adDate"></param>
    ''' <param name="afOpen"></param>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="afVolume"></param>
    ''' <param name="afOpenInt"></param>
    ''' <param name="nBarsSaved"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, _
                      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, _
                      ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByVal bAppend As Boolean, _
                      ByVal lNumRec As Integer, ByRef adDate() As Date, _
                       ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                       ByRef afVolume() As Single, _
                       ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer
    ''' <summary>
    ''' Deletes the data-containing files, for sSymbol, sCountry, sExchange, sPath, nProfileMode, nPeriodicity, nCompression.
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="sPath"></param>
    ''' <param name="nProfileMode"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="bRefresh"></param>
    ''' <remarks></remarks>
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                   ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, _
                   ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, ByVal bRefresh As Boolean)
    ''' <summary>
    ''' Erases all data files for nProfileMode. Also clears the in-memory collection of symbols.
    ''' </summary>
    ''' <param name="nProfileMode"></param>
    ''' <remarks></remarks>
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)
    ''' <summary>
    ''' Returns array of available countries
    ''' </summary>
    ''' <param name="lNumCountries"></param>
    ''' <param name="asCountries"></param>
    ''' <remarks></remarks>
    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)

    ''' <summary>
    ''' Called during setup to obtain a list of filters and their description.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="lNumLists"></param>
    ''' <param name="asLists"></param>
    ''' <remarks></remarks>
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' Retrieves the symbol information for all the symbols in a particular list.
    ''' </summary>
    ''' <param name="sList"></param>
    ''' <param name="lNumSymbols"></param>
    ''' <param name="nNumFields"></param>
    ''' <param name="asCaption"></param>
    ''' <param name="anType"></param>
    ''' <param name="avInfo"></param>
    ''' <remarks></remarks>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, _
                   ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

    ''' <summary>
    ''' Retrieves the profile for sSymbol in sList as array in tSymbolInfo. Returns True if succesfull.
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="tSymbolInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean
    ''' <summary>
    ''' Reloads the profiles at next call for this symbol type
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <remarks></remarks>
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Reference to the compatible vendor format
    ''' </summary>
    ''' <param name="sFormatName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave

End Interface
