''' <summary>
''' Declares, under a fixed COM Guid, a batch data download contract. Initialize takes a data path,
''' credentials and a maintenance flag, symbol types are set up and refreshed one at a time, and
''' Terminate is also part of the contract. DownloadBatch takes nNumSymbolTypes entries of
''' anSymbolType and reports symbols-database and fields-list updates through ByRef Boolean arrays.
''' Single-symbol members download data or delete it, either the whole series, the data after a
''' date, or a number of bars. Per-country dates tell when quotes and subscriptions were last
''' updated, and IsOptionableSymbol gives its answer through a ByRef flag that is separate from its
''' Boolean result.
''' </summary>
<System.Runtime.InteropServices.Guid("A1C6EC7B-2496-418E-BFE1-0A5DF88A2DA2")> _
Public Interface IOmniDataBatchDownload
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean

    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)

    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)

    Sub Terminate()

    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    Sub EditSettings(ByVal sIniPath As String)
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As Boolean
    Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, _
                            ByRef anSymbolType() As enuSymbolType, _
                            ByVal nNumSymbolTypes As Integer, _
                            ByVal bData As Boolean, _
                            ByRef abSymbolsDBUpdated() As Boolean, _
                            ByRef abFieldsListUpdated() As Boolean) As Boolean
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType) As Boolean

    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, _
                                    ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, _
                                    ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, _
                                    ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, _
                                    ByVal nNumBarsToDelete As Integer) As Boolean

    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    Function IsOptionableSymbol(ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByRef bOptionable As Boolean) As Boolean
    'Shared OpenBatch object on the Server Waiting to Finish
    'Wait until client is logged off if shared on the Server (OpenObject on server)
    Sub WaitOpenObjectsFinished()

    'OmniTrader Methods
    Sub DownloadEarningsCalendar()
End Interface
