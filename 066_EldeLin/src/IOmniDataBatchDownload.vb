Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes this interface's COM identity, and changing it breaks COM clients built against
''' it.
''' </summary>
<Guid("8FC47C32-B96E-45E0-A498-4AC31BB8FFA7")> _
Public Interface IOmniDataBatchDownload
    'sDataPath is needed from construction but may be needed if program crashes
    'and is restarted. if Profile is passed in instead sometimes OT crashes as
    'IOTUtility is not fully initialized at this time. Potential for infinite
    'loop if IOTUtility is closing and the Omnidata Initialization Gets another
    'crash and is reopened?
    'may have success with passing cot path instead
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)
    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
    Sub Terminate()
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    Sub EditSettings(ByVal sIniPath As String)
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' anSymbolType and the two result arrays are ByRef, so the implementation may replace or
    ''' resize them. Read their length after the call.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, _
                    ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, _
                    ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String, _
                    ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, _
                    ByRef abSymbolsDBUpdated As Boolean(), ByRef abFieldsListUpdated As Boolean()) As Boolean

    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
    ' Use this instead of changing the OptionFlag in the database 
    'as may be updated in future according to specification in PTR #4207445
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean
    Sub WaitOpenObjectsFinished()
    ''' <summary>
    ''' Parameters with neither ByVal nor ByRef are passed ByVal, so nothing is written back to the
    ''' caller.
    ''' </summary>
    Sub DownloadEarningsCalendar(bForce As Boolean, sSymbol As String)
    Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function IsInstalled() As Boolean

    Sub SetFLSymbolsOnly()
End Interface
