Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


''' <summary>
''' The Guid fixes the COM identity and must stay unchanged. Unlike ITelvoDexager, this interface
''' does not inherit IDisposable. Period is the default property, so oServer(nPeriodicity,
''' nCompression) returns the IPeriod directly. FreeDataReference takes the listeners as well as the
''' data, so pass the same bar and tick listeners that were given to GetDataReference. Both calls
''' take two listener objects, one of each notify kind.
''' </summary>
<Guid("C562649F-9A12-40A5-BD1F-8FE622741D7D")>
Public Interface IDataServer


#Region "Properties"

    ''' <summary>
    ''' Compatibility with OT6.2: enabled if autodetect option is also a feature
    ''' </summary>     
    ''' <remarks>Internal</remarks>
    Property UIDetectorFeatureEnabled() As Boolean

    ''' <summary>
    ''' Default indexable property for Period
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <value>The specific IPeriod object that is pointing to the data series in the data server</value>
    ''' <returns>The IPeriod object that is pointing to the data series in the data server</returns>
    ''' <remarks></remarks>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod

    ''' <summary>
    ''' ReadOnly. It reports a capability of the server and cannot be switched by callers.
    ''' </summary>
    ReadOnly Property IntradayDataFeed() As Boolean

    ''' <summary>
    ''' The connection status.  Note that Connected status may not be known for some time during initial connection to the data feed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>True if connected to a data server (or awaiting updated connection status), False if unable to connect to data server</remarks>
    ReadOnly Property Connected() As Boolean

    ''' <summary>
    ''' If Enabled is set to False, all pending real time updates are deleted from the event queue
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Enabled() As Boolean

    ''' <summary>
    ''' Gets if the data server has EOD capability, set EOD mode. In this mode the data server starts performing EOD updates. This feature is used to download data during the night between market EODs.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Internal</remarks>
    Property EOD() As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Queries whether previous close data is loaded for a Period object
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks>To ensure that previous close is fully loaded, wait for D1 to be loaded which is done after other periodicities. Events are not generated on pc loading</remarks>
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' <summary>
    ''' Queues the symbol for processing
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="Country"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nPriorityTo"></param>
    ''' <remarks></remarks>
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    ''' <summary>
    ''' Creates a reference to data for this DataServer and starts watching notifications
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="oNotify"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    ''' <summary>
    ''' Deletes a reference to data for this DataServer and stops watching notifications
    ''' </summary>
    ''' <param name="oData"></param>
    ''' <param name="oNotify"></param>
    ''' <remarks></remarks>
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    ''' <summary>
    ''' Uses the same four-part key as GetDataReference but takes no listeners, so it only queries.
    ''' </summary>
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Freezes or unfreezes the datafeed
    ''' </summary>
    ''' <param name="bPaused"></param>
    ''' <remarks></remarks>
    Sub Pause(ByVal bPaused As Boolean)

    ''' <summary>
    ''' Returns the IB symbol
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    ''' <summary>
    ''' Keyed by periodicity and compression only. The symbol is whatever this server instance
    ''' serves.
    ''' </summary>
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ''' <param name="nRefPeriodicity"></param>
    ''' <param name="nRefCompression"></param>
    ''' <param name="nUpperLower"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="nBasePeriodicity"></param>
    ''' <param name="nBaseCompression"></param>
    ''' <param name="sShortTimeframeDesc"></param>
    ''' <param name="bNonTimeBased"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetUpperLowerTimeframe(ByVal nRefPeriodicity As enuPeriodicity, ByVal nRefCompression As Short, ByVal nUpperLower As Integer,
                                    ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short,
                                    ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short,
            ByRef sShortTimeframeDesc As String, ByRef bNonTimeBased As Boolean) As Boolean


#End Region


End Interface
