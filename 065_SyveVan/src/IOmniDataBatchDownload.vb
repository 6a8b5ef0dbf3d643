' Declares the batch side of OmniData downloading, exposed to COM under a fixed interface ID. A
' caller supplies a data path and credentials, prepares each symbol type, then refreshes,
' downloads one symbol or a batch, and deletes stored bars. The declarations group these members
' as first-level setup and teardown and second-level work. They also add date queries and an
' optionable check.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute fixes the COM interface ID, so COM clients that bind to it stop matching if
''' it changes.
''' </summary>
<Guid("584124B5-31DD-4FAD-AC81-0E09014316B8")>
Public Interface IOmniDataBatchDownload

    '-----------------------------------------------------------------------
    'IsOmniDataCurrentFeed
    ' Description : Pass through from data feed, True means the current feed is OmniData, replaces 
    '   UseOmniData flag
    '------------------------------------------------------------------------
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean

    '******** First level of functions ********
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
    ''' <summary>
    ''' Takes one enuSymbolType value, so each symbol type is prepared by its own call.
    ''' </summary>
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)
    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
    Sub Terminate()

    '******** Second level of functions ********
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' The settings source is passed in as a path on each call rather than taken from Initialize.
    ''' </summary>
    Sub EditSettings(ByVal sIniPath As String)
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' nNumSymbolTypes gives how many entries of anSymbolType to use. The arrays are ByRef, so an
    ''' implementation can replace or resize them and the caller sees the result.
    ''' </summary>
    Function DownloadBatch _
        (ByVal nWndParent As Integer,
         ByVal bSilent As Boolean,
         ByRef anSymbolType As enuSymbolType(),
         ByVal nNumSymbolTypes As Integer,
         ByVal bData As Boolean,
         ByRef abSymbolsDBUpdated As Boolean(),
         ByRef abFieldsListUpdated As Boolean()) As Boolean


    '******** Exposed functions ********
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' The date overload selects data after dDeleteAfterDate, while the bars overload below takes a
    ''' count of bars.
    ''' </summary>
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As DateTime
    ''' <summary>
    ''' Two results come back: the Boolean return and the ByRef bOptionable flag, so the flag is
    ''' only meaningful alongside the return value.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean

End Interface
