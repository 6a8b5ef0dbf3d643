Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Period is the Default property, so oServer(nPeriodicity, nCompression) is the same call as
''' oServer.Period(nPeriodicity, nCompression).
''' </summary>
<Guid("A927A536-50C4-47D9-B636-EEF96082B9B2")> Public Interface IDataServer
    Property UIDetectorFeatureEnabled() As Boolean

    ''' Returns the period object for the default symbol
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    ReadOnly Property IntradayDataFeed() As Boolean
    ReadOnly Property Connected() As Boolean
    Property [Enabled]() As Boolean
    Property EOD() As Boolean

    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' Set the data downloading priority based on the next event.
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    ''' This function finds an IOTRTData object, returns its reference when it found successfully and adds the data
    ''' caller object to receive data when it changes.
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    ''' <summary>
    ''' Pass the same oNotify and oNotifyTicks that were given to GetDataReference, so the
    ''' registration released is the one that was made.
    ''' </summary>
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' Pausing and Continuing is independent from enabling and disabling.
    '''   When disabled, data server is off. Period data is still stored. If sleeping is added,
    '''   after the data was disabled, it will make no difference.
    '''   During paused state, data server can be disabled or enabled (does not matter). When
    '''   data it enabled again, it will not download data aggressively but will behave just like a
    '''   real time ticker.
    ''' Pauses Data retreival when in backtesting state
    Sub Pause(ByVal bPaused As Boolean)

    ''' Each symbol has its own distinct Interactive Broker symbol
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ''' Returns last bar's date for a specific periodicity and compression.
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

End Interface
