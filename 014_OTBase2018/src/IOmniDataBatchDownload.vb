' Contract for a batch data downloader. Initialize takes a data path, credentials and a
' maintenance flag, InitializeSymbolType sets up one symbol type, and Terminate is declared for
' teardown. In between, the downloader can refresh data, download one symbol or a whole batch,
' trim stored history, and report when quotes and subscriptions were last updated. It can also
' check whether a symbol is optionable and whether a partial batch is configured.
Imports System.Runtime.InteropServices


<Guid("A81292EC-3A75-48C2-A459-B494CC45E5C1")> _
Public Interface IOmniDataBatchDownload
  ReadOnly Property IsOmniDataCurrentFeed() As Boolean

  Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
  Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)
  Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
  Sub Terminate()
  Sub Refresh(ByVal nSymbolType As enuSymbolType)
  Sub EditSettings(ByVal sIniPath As String)
  Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  ''' <summary>
  ''' nNumSymbolTypes travels beside anSymbolType as a separate count. The two Boolean arrays are
  ''' ByRef, so the callee can reallocate them and the caller sees the result.
  ''' </summary>
  Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, _
                         ByVal bData As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean
  Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  ''' <summary>
  ''' The three deletion variants share the symbol key: all data, data after a given date, or a
  ''' number of bars.
  ''' </summary>
  Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
  Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean
  Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
  Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
  ''' <summary>
  ''' The Boolean result and the ByRef bOptionable are separate values, so a caller must read both.
  ''' </summary>
  Function IsOptionableSymbol(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByRef bOptionable As Boolean) As Boolean

  Sub WaitOpenObjectsFinished()
  Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)
  Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
  
  Function IsInstalled() As Boolean

  Sub SetFLSymbolsOnly()
End Interface
