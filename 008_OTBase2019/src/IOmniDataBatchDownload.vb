' Declares a COM-visible contract for fetching, refreshing and pruning stored market data. Most
' per-symbol members take the same four-part key of symbol, country, exchange and symbol type.
' Setup is split in two: Initialize takes the data path, credentials and a maintenance flag, and
' InitializeSymbolType sets up a symbol type. DownloadBatch works over an array of symbol types.
' Besides its single Boolean result, it reports per-type outcomes through two caller-supplied
' Boolean arrays, one for the symbols database and one for the fields list.
Option Explicit On
Imports System.Runtime.InteropServices

'*****************************************************************************
'Interface IOmniDataBatchDownload
'*****************************************************************************
<Guid("D3878040-8C95-46F2-A14C-E86FB28CD371")> _
Public Interface IOmniDataBatchDownload

  ReadOnly Property IsOmniDataCurrentFeed() As Boolean
  ''' <summary>
  ''' The credentials and the maintenance flag arrive together here. The symbol type and the
  ''' automatic flag are set through the separate InitializeSymbolType member.
  ''' </summary>
  Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
  Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

  Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
  Sub Terminate()
  Sub Refresh(ByVal nSymbolType As enuSymbolType)
  Sub EditSettings(ByVal sIniPath As String)


  Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

  'nuSymbolType refers to the SRC in the fields list --> can also be passed a value of enuSymbolType.enuAllFieldsList
  Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean
  Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                  ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
  ''' <summary>
  ''' The three delete members share one symbol key and differ only in their last argument: none, a
  ''' cutoff date after which data goes, or a number of bars.
  ''' </summary>
  Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                  ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

  'Used in Download and shared calss between Download Batch and the Setup tab
  Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

  'Used in Download and shared calss between Download Batch and the Setup tab
  Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

  ''' <summary>
  ''' Optionability comes back through the ByRef bOptionable flag, which is separate from the
  ''' function's Boolean result. Callers must read the flag, not the return value, to learn whether
  ''' the symbol is optionable.
  ''' </summary>
  Function IsOptionableSymbol(ByVal sSymbol As String,
                              ByVal sCountry As String,
                              ByVal sExchange As String,
                              ByVal nSymbolType As enuSymbolType,
                              ByRef bOptionable As Boolean) As Boolean

  Sub WaitOpenObjectsFinished()

  'Estimize
  Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)

  ''' <summary>
  ''' Answers per country and symbol type, the same pair that QuotesLastUpdated and
  ''' SubscriptionsLastUpdated are keyed on.
  ''' </summary>
  Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean

  Function IsInstalled() As Boolean

  Sub SetFLSymbolsOnly()

End Interface 'IOmniDataBatchDownload
