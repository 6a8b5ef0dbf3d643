' Supplies market data: period objects by periodicity and compression, and live data references
' per symbol. GetDataReference and FreeDataReference form a pair. The release takes the data
' object together with the same plain and tick listeners, so each reference is handed back along
' with the listeners it was obtained with.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("20EB8528-3920-4D1C-8C60-3147D6B16B75")> Public Interface IDataServer

    '-----------------------------------------------------------------------------
    'Purp: To enable/disable the use of this feature
    '-----------------------------------------------------------------------------
    Property UIDetectorFeatureEnabled() As Boolean

    ''' <summary>
    ''' The Default indexer lets callers write oServer(nPeriodicity, nCompression) to get an
    ''' IPeriod.
    ''' </summary>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod

    ReadOnly Property IntradayDataFeed() As Boolean

    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
