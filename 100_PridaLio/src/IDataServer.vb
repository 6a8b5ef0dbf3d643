' Describes a data source that hands out per-timeframe IPeriod objects and per-symbol real-time
' data references, reports whether data is held or loaded, and sets symbol priority.
Option Explicit On

Imports System.Runtime.InteropServices
Imports dao


<Runtime.InteropServices.Guid("5BBAEA3B-1901-4285-93A9-D039C542C570")>
Public Interface IDataServer
  Property UIDetectorFeatureEnabled As Boolean
  ''' <summary>
  ''' As the Default property it is read as oServer(nPeriodicity, nCompression).
  ''' </summary>
  Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity,
                                   ByVal nCompression As Int16) As IPeriod
  ReadOnly Property IntradayDataFeed As Boolean

  Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity,
                      ByVal nCompression As Int16) As Boolean

  ''' <summary>
  ''' Its second parameter is named Country, without the s prefix, for callers using named
  ''' arguments.
  ''' </summary>
  Sub SetSymbolPriority(ByVal sSymbol As String,
                        ByVal Country As String,
                        ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType,
                        ByVal sSource As String,
                        ByVal nPriorityTo As enuEventPriority)

  ''' <summary>
  ''' FreeDataReference takes back the data object and both notify objects, so a caller must keep
  ''' all three from this call to release the reference.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String,
                            ByVal sCountry As String,
                            ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType,
                            ByVal oNotify As IOTDataNotify,
                            ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

  Sub FreeDataReference(ByVal oData As IOTRTData,
                        ByVal oNotify As IOTDataNotify,
                        ByVal oNotifyTicks As IOTDataNotifyTicks)

  Function ContainsData(ByVal sSymbol As String,
                        ByVal sCountry As String,
                        ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
