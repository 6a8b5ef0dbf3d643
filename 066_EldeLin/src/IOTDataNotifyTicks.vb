Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes this interface's COM identity. afTicks and adTimes are passed ByRef as parallel
''' arrays.
''' </summary>
<Guid("B55394FE-C2AE-48F2-BD45-43515907975E")> _
Public Interface IOTDataNotifyTicks
    ''' <summary>
    ''' Notify of anonymous trades (and their times)
    ''' </summary>
    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)

    ReadOnly Property Name() As String
End Interface
