' Declares a batch data-download service. Initialize takes a data path, credentials and a
' maintenance flag. InitializeSymbolType prepares a symbol type, and DownloadBatch runs an update
' over several symbol types at once. Single-symbol download, three delete variants, last-updated
' queries and Terminate complete the set. Results come back as Booleans, Dates or ByRef arrays.
Imports System.Runtime.InteropServices
<System.Runtime.InteropServices.Guid("F2A50329-F386-453B-9780-29363C7FB71E")> _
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
    ''' The symbol-type array and nNumSymbolTypes are passed separately, so the count can differ
    ''' from the array length. abSymbolsDBUpdated and abFieldsListUpdated are ByRef, so the
    ''' implementer can size and fill them for the caller.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, _
                            ByVal bSilent As Boolean, _
                            ByRef anSymbolType() As enuSymbolType, _
                            ByVal nNumSymbolTypes As Integer, _
                            ByVal bData As Boolean, _
                            ByVal sSubscriptionsToUpdate As String, _
                            ByVal bAnalyzeSymbolLists As Boolean, _
                            ByVal bSelectedScansOnly As Boolean, _
                            ByVal bMoveToLeftOfFL As Boolean, _
                            ByRef abSymbolsDBUpdated() As Boolean, _
                            ByRef abFieldsListUpdated() As Boolean) As Boolean
    ''' <summary>
    ''' The three deletes share the symbol key: one deletes all data, one takes a cut-off date, and
    ''' one takes a bar count. Each returns a Boolean.
    ''' </summary>
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
    ''' <summary>
    ''' The result and bOptionable are separate Booleans. The call's own return value is distinct
    ''' from the answer written into bOptionable.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean
    Sub WaitOpenObjectsFinished()
    Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)
    Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function IsInstalled() As Boolean
    Sub SetFLSymbolsOnly()
End Interface
