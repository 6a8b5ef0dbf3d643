Partial Public Class CBatchDownload
    ''' <summary>State of a file transfer of the batch download (CASyncStateDownloadDalriza.Status, frmBatchDownload.Status).</summary>
    Public Enum enuTransferStatus
        enuInProgress = 0
        enuDone
    End Enum

    Public Delegate Sub DelegateAbortCloseForm()

    ''' <summary>Section of the settings file that holds the proxy settings.</summary>
    Private Const INISECTIONPROXY As String = "Proxy"

    ' The batch being downloaded (DownloadBatch and UpdateHistory set them): its symbol types and, per type, the dates
    ' and subscriptions the caller keeps.
    Private manSymbolType() As enuSymbolType
    Private mnNumSymbolTypes As Integer
    Private mnNumSymbolTypesInstalled As Integer
    Private madLastCompleteDate() As Date
    Private madLastUpdatedDate() As Date
    Private madFundamentalsDate() As Date
    Private madFundamentalsLastUpdated() As Date
    Private madFundamentalsHistoryLastUpdated() As Date
    Private maoSubscriptions() As CSubscriptionCollection

    ' Progress: the share of the whole each phase takes (SetPercentageStatusValues) and the current phase.
    Private madProcessPercent(9) As Double
    Private mnCurProcess As Integer

    Private moFrm As frmBatchDownload
    Private mdelAbortCloseForm As DelegateAbortCloseForm
    Private moUpdateHistThread As CThread
    Private moUpdateHistState As CASyncStateHistUpdate
    Private moActiveDownload As CASyncStateDownloadDalriza
    Private mbUserAbort As Boolean
    Private mbSilent As Boolean
    Private msDebugSymbol As String = String.Empty

    ' What the history update changed.
    Private mbSymbolsDBUpdated As Boolean
    Private mbFundamentalsUpdated As Boolean
    Private mbListsUpdated As Boolean
    Private mbSubscriptionsUpdated As Boolean
    Private mbFieldsUpdated As Boolean
    Private mcolFieldsUpdated As New Specialized.StringCollection

    ''' <summary>The newest version of the SQL commands file (ProcessSQLCommands) this build reads.</summary>
    Private moVersionFCM As New Version(GENERIC_FILE_VERSION)
End Class
