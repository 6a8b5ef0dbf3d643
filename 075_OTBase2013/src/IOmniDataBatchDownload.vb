Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity, and COM clients bind to members in declaration
''' order. New members belong after WaitOpenObjectsFinished, and existing signatures must stay as
''' they are.
''' </summary>
<Guid("A93D134F-9E8C-496D-9268-841A9A70B534")> _
Public Interface IOmniDataBatchDownload

    ''' <summary>
    '''  Dynamic way of checking if current profile uses OmniData Server to feed data to OmniTrader
    ''' </summary>
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean

    ''' <summary>
    '''  Initializes communication with the OmniData server
    ''' </summary>
    ''' <param name="sDataPath">Full path to the OmniData data folder</param>
    ''' <param name="sUser">User name for OmniData server</param>
    ''' <param name="sPassWord">Password for OmniData server</param>
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)

    ''' <summary>
    '''  Initializes communication with the OmniData server for a specific symbol type
    ''' </summary>
    ''' <param name="nSymbolType">SymbolType to reinitialize</param>
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

    ''' <summary>
    '''  Checks that the user is subscribed to relevant exchanges and that
    '''  all files are properly installed
    ''' </summary>
    ''' <param name="sCountry">A valid country name</param>
    ''' <param name="nSymbolType">A valid symbol type</param>
    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
    ''' <summary>
    ''' This ends what Initialize and InitializeSymbolType set up. Nothing in this declaration says
    ''' whether Initialize may be called again after it.
    ''' </summary>
    Sub Terminate()

    ''' <summary>
    '''  Refreshes the omnidata installation
    ''' </summary>
    ''' <param name="nSymbolType">Only this symboltype will be refreshed</param>
    ''' <remarks>
    ''' - Symbollist in SLI files will be updated from the OmniData servers
    ''' - Symboldb will be refreshed from the updated SLI file
    ''' - BoxID will be updated if BoxID server is up
    ''' </remarks>
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    Sub EditSettings(ByVal sIniPath As String)

    ''' <summary>
    '''  Downloads all data for the given symbol
    ''' </summary>
    ''' <param name="sSymbol">Symbol to download</param>
    ''' <param name="sCountry">Country of the symbol</param>
    ''' <param name="sExchange">Exchange of the symbol</param>
    ''' <param name="nSymbolType">Symboltype to download</param>
    ''' <returns>True if successfull</returns>
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    '''  Downloads data into the OmniData installation. Needs a valid symbollist.
    ''' </summary>
    ''' <param name="nWndParent">Parent window of the status display</param>
    ''' <param name="bSilent">No status display</param>
    ''' <param name="anSymbolType">Not yet used</param>
    ''' <param name="bData">Download DB data or just updates</param>
    ''' <param name="abSymbolsDBUpdated">Tells the caller for which symboltypes the symboldb were updated</param>
    ''' <param name="abFieldsListUpdated">Tells the caller for which symboltypes the fieldslist were updated</param>
    ''' <returns>True if successfull</returns>
    Function DownloadBatch( _
            ByVal nWndParent As Integer, ByVal bSilent As Boolean, _
            ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, _
            ByVal bData As Boolean, _
            ByRef abSymbolsDBUpdated() As Boolean, _
            ByRef abFieldsListUpdated() As Boolean) _
        As Boolean

    ''' <summary>
    '''  Deletes data if symbol is found in symboldb
    ''' </summary>
    ''' <param name="sSymbol">Symbol to download</param>
    ''' <param name="sCountry">Country of the symbol</param>
    ''' <param name="sExchange">Exchange of the symbol</param>
    ''' <param name="nSymbolType">Symboltype to download</param>
    ''' <returns>True if successfull</returns>
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    '''  Deletes data if symbol is found in symboldb
    ''' </summary>
    ''' <param name="sSymbol">Symbol to download</param>
    ''' <param name="sCountry">Country of the symbol</param>
    ''' <param name="sExchange">Exchange of the symbol</param>
    ''' <param name="nSymbolType">Symboltype to download</param>
    ''' <param name="dDeleteAfterDate">Date after which to delete data</param>
    ''' <returns>True if successfull</returns>
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean

    ''' <summary>
    '''  Deletes data if symbol is found in symboldb
    ''' </summary>
    ''' <param name="sSymbol">Symbol to download</param>
    ''' <param name="sCountry">Country of the symbol</param>
    ''' <param name="sExchange">Exchange of the symbol</param>
    ''' <param name="nSymbolType">Symboltype to download</param>
    ''' <param name="nNumBarsToDelete">Number of bars to delete</param>
    ''' <returns>True if successfull</returns>
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

    ''' <summary>
    '''  Returns date when quotes file was last updated.
    ''' </summary>
    ''' <param name="sCountry">Country</param>
    ''' <param name="nSymbolType">Symboltype</param>
    ''' <returns>Last update date</returns>
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    '''  Returns date when subscription file was last updated.
    ''' </summary>
    ''' <param name="sCountry">Country</param>
    ''' <param name="nSymbolType">Symboltype</param>
    ''' <param name="bData">Data or updates subscriptions</param>
    ''' <returns>Last update date</returns>
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    ''' <summary>
    ''' There are two separate outputs here: the Boolean result and the ByRef bOptionable. The
    ''' result alone is not the optionable answer, so read bOptionable for that. It must be passed
    ''' as a variable to see the value.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean
    ''' <summary>
    ''' This takes no arguments and returns nothing. Any outcome has to be observed through other
    ''' members.
    ''' </summary>
    Sub WaitOpenObjectsFinished()

End Interface
