'	Batch download of data.
<System.Runtime.InteropServices.Guid("97044FDF-A89C-4FB4-906E-CB8FE73A344E")> _
Public Interface IOmniDataBatchDownload

   ''' <summary>
   ''' Get whether the current feed is the OmniData feed.
   ''' </summary>
   ReadOnly Property IsOmniDataCurrentFeed() As Boolean

   ''' <summary>
   ''' Initialize the download.
   ''' </summary>
   Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)

   ''' <summary>
   ''' Initialize a symbol type.
   ''' </summary>
   Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

   ''' <summary>
   ''' Check the data install status.
   ''' </summary>
   Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)

   ''' <summary>
   ''' Terminate the download.
   ''' </summary>
   Sub Terminate()

   ''' <summary>
   ''' Refresh a symbol type.
   ''' </summary>
   Sub Refresh(ByVal nSymbolType As enuSymbolType)

   ''' <summary>
   ''' Edit the settings.
   ''' </summary>
   Sub EditSettings(ByVal sIniPath As String)

   ''' <summary>
   ''' Download a symbol.
   ''' </summary>
   Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

   ''' <summary>
   ''' Download a batch.
   ''' </summary>
   Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean

   ''' <summary>
   ''' Delete the data of a symbol.
   ''' </summary>
   Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

   ''' <summary>
   ''' Delete the data of a symbol after a date.
   ''' </summary>
   Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean

   ''' <summary>
   ''' Delete a number of bars of a symbol.
   ''' </summary>
   Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

   ''' <summary>
   ''' Get when quotes were last updated.
   ''' </summary>
   Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

   ''' <summary>
   ''' Get when subscriptions were last updated.
   ''' </summary>
   Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

   ''' <summary>
   ''' Determine whether a symbol is optionable.
   ''' </summary>
   Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean

End Interface
