' Declares the COM-visible contract for batch data maintenance. Initialize takes a data path,
' credentials and a maintenance flag, and InitializeSymbolType prepares one symbol type. It can
' download one symbol or a batch, and delete a symbol's data entirely, after a date or by a number
' of bars. It reports last-update dates for quotes and subscriptions, and Terminate ends it.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("7CDBB376-D646-473B-B551-B2CB777251FC")> _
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
    ''' anSymbolType holds nNumSymbolTypes entries. The two ByRef Boolean arrays return flags for
    ''' symbols-database and fields-list updates, and nWndParent passes a window handle as an
    ''' Integer.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    ''' <summary>
    ''' The three delete methods differ only in their last argument: none, a cutoff date, or a bar
    ''' count.
    ''' </summary>
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    ''' <summary>
    ''' Yields two Booleans: the return value, and bOptionable set through ByRef, which a caller
    ''' must read separately.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean

    Sub WaitOpenObjectsFinished()

    Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)

End Interface
