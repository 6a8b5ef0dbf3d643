' Serves market data: IPeriod objects by periodicity and compression, real-time data references
' per symbol with notify sinks, symbol priority settings, and checks for loaded or held data.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3F1073CE-72B8-4AD9-B557-D4DB48DFEE3B")> Public Interface IDataServer
	Property UIDetectorFeatureEnabled() As Boolean

    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity,
                            ByVal nCompression As Short
                            ) As IPeriod

    ReadOnly Property IntradayDataFeed() As Boolean
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    ''' <summary>
    ''' GetDataReference takes a bar sink and a tick sink along with the symbol and returns an
    ''' IOTRTData; FreeDataReference takes that object and both sinks back.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                ByVal nSymbolType As enuSymbolType,
                ByVal oNotify As IOTDataNotify,
                ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    Sub FreeDataReference(ByVal oData As IOTRTData,
                        ByVal oNotify As IOTDataNotify,
                        ByVal oNotifyTicks As IOTDataNotifyTicks
                        )
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
