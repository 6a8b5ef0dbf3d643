Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' afTicks and adTimes arrive ByRef, so a handler that resizes or reassigns them changes the
''' caller's arrays. Copy them if they must outlive the call.
''' </summary>
<Guid("505A4586-8C17-48F3-AD41-900F65087386")> _
Public Interface IOTDataNotifyTicks

    ' IOTDataNotifyTicks interface/notes
    '
    ' Description:
    '   This is the interface that should be implemented by objects that
    '   wish to receive information about individual trades of the data for
    '   highly advanced purposes.  It is not meant to be used by standard OT users.

    ' Notes:
    '   Each call to NotifyTick is treated like an event, so it
    '   should not be handled in a component dependant way, only
    '   with objects that don't need a lot of speed.
    '
    '   Each call to NotifyTicks contains a list of all the trades
    '   in each data subscriber

    ' Notify with all the trades in the ticks received
    ' in this particular message from the vendor.
    Sub NotifyTrades(ByVal oRTData As IOTRTData, _
                     ByRef afTicks() As Single, _
                     ByRef adTimes() As Date)

    ' Registers a user defined string in the notification object
    ReadOnly Property Name() As String

End Interface
