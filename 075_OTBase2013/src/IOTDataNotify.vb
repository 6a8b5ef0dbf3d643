Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Every member must be implemented, even where the notes below call a message type optional; an
''' empty body is how an implementer skips one. NotifyChange carries the message kind in nMessage,
''' so a single implementation handles the seize, pointer-changed and changed messages by branching
''' on it. oRTData arrives ByVal as a reference, so a handler works on the same object the source
''' passed, not a copy. The Guid fixes this interface's COM identity.
''' </summary>
<Guid("CD9E72E9-D521-4392-B384-75419602C23E")> _
Public Interface IOTDataNotify

    ' IOTDataNotify interface/notes
    '
    ' Description:
    '   This is the interface that should be implemented by objects that
    '   wish to receive information about data changes.

    ' Notes:
    '   Each call to NotifyTick is treated like an event, so it
    '   should not be handled in a component dependant way, only
    '   with objects that don't need a lot of speed.
    '
    '   In the case of OCX/DLL components, then a special object
    '   must be used that implements the IOTDataNotify, but
    '   is automation, and raises events to OCX/DLL.  For speed,
    '   such an object could be implemented with one instance per
    '   chart or group of charts.

    ' enuData_SeizePtrUsage
    '   With this message, the notified object receives an OTRealTimeData object,
    '   which will contain a string and long with the Symbol, Field & Periodicity,
    '   whose Realtime data data is being seized.  In the StructProperty, the string
    '   will contain the Symbol, Field and Periodicity information whose Realtime
    '   data Table is about to be seized.  The Long will then contain the key identifying
    '   for which subscriber the source object is seizing
    '   use of the Realtime data table pointer.  When the source component is
    '   finished it will issue an enuData_PtrChanged as usual.
    '   When the destination component receives this message and record pointers
    '   are used the destination component must free up all record pointers
    '   before setting to nothing.

    '   Note: If pointers are used the source component MUST gain
    '   access to the recordset first or else there may be data corruption problems.

    '   Implementing this message type is optional. You only need to
    '   implement it if you plan to access the data table directly,
    '   but avoid calling DataChanged multiple times to minimize
    '   overhead. If you don't plan to access the data table
    '   directly by seizing the pointer, it is not recommended you
    '   implement it.

    ' enuData_PtrChanged
    '   With this message, the notified object receives an OTRealTimeData
    '   object, which contains a string and long with the Symbol, Field
    '   and Periodicity, whose Realtime data data is being changed.

    '   If you are implementing enuData_SeizePtrUsage by freeing up
    '   your record pointers and then setting the global variables
    '   to nothing, you MUST get new record pointers here before you
    '   continue any other processing, otherwise you will be working
    '   with non-valid pointers.

    '   Implementing this message type is highly recommended. If you
    '   seize the pointer, it is REQUIRED this message type be used,
    '   otherwise your application will crash.

    ' enuData_Changed
    '   With this message, the notified object receives an OTRealTimeData
    '   object, which contains a string and long with the Symbol, Field
    '   & Periodicity whose Realtime data data has just changed.

    '   Do not use record pointers here to get at your data. The
    '   source component will be gaining access to the same recordset
    '   using a GetForEditting call. For this reason, you need to use
    '   the reference to the RecordSet that you are given in the OTRealTimeData
    '   object in the message. However you CANNOT gain access to
    '   any data in this recordset yet. The source component will be performing
    '   a GetForEditting on this recordset, and you will thus be blocked
    '   until the script editting is complete (a script could be harmless
    '   and only add a sub, or it could be just closing). Therefore,
    '   in this procedure you can retrieve a reference to the DP table
    '   but can't access it yet.  You cannot seize the pointer either.

    '   If you must update your record pointers, you should do it in
    '   the enuDP_PtrChanged notification, as that is not locked
    '   for editting by the source component.

    '   You can assume at this point that the pointers are valid
    '   and all your fields contain the information the scripter
    '   wants. Because of this you can immediately perform your
    '   change to the DP.

    '   There is a slight chance that if you don't want to do any
    '   processing you may be able to get away with not implementing
    '   this message type. This is highly not recommended though..


    ' Notifys with a single tick received from a datasource
    Sub NotifyTick(ByVal oRTData As IOTRTData, _
                   ByVal bTrade As Boolean, _
                   ByVal bLastTick As Boolean)

    ' Notifys the receipt of a bar
    Sub NotifyBars(ByVal oRTData As IOTRTData, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal nNumBars As Integer)

    ' Notifys Data object change
    Sub NotifyChange(ByVal oRTData As IOTRTData, _
                     ByVal nMessage As enuDataChangedType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short)
    ' Registers a user defined string in the notification object
    ReadOnly Property Name() As String

    ' Description: Check if it's an OTChart object
    ReadOnly Property IsChart() As Boolean
End Interface
