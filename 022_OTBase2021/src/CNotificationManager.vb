' Keeps a registry of listeners for each broker and fans events out to them, for five kinds of
' listener: broker connection, account, order, order notification and position. A caller registers
' a listener with an Advise method and gets back a string handle. It passes that handle, with the
' same broker key, to the matching Unadvise method, and UnadviseAll drops every listener of one
' broker in all five registries at once. The Notify methods look up the broker's listeners, copy
' them to a list and call, on each one, the single interface member that matches the event enum
' value. Each registry is a SortedList keyed by broker that holds a SortedList keyed by handle,
' and each kind has its own counter for handle numbers.
Option Strict On
Option Explicit On

Public Class CNotificationManager
    Implements System.IDisposable

    ''' <summary>
    ''' Outer key is the broker string and inner key is the handle from AdviseBrokerEvents. The
    ''' inner list for a broker is created on its first Advise and stays in place after its last
    ''' Unadvise, even when empty; only UnadviseAll removes it.
    ''' </summary>
    Private mcolBrokerNotify As SortedList(Of String, SortedList(Of String, IBrokerEventsNotify))
    ''' <summary>
    ''' Handle number for broker listeners. It is incremented before each use, is never reset or
    ''' decremented, and is shared by all brokers. The first registration on any broker ends in
    ''' "_1", the next registration on any broker ends in "_2", and so on. So within this kind, the
    ''' part of a handle after its last underscore is unique.
    ''' </summary>
    Private _IDBrokerNotify As Long

    ''' <summary>
    ''' Account listeners per broker, then per handle. Filled by AdviseAccountEvents, read by
    ''' NotifyAccountEvent, and numbered by the counter below.
    ''' </summary>
    Private mcolAccountNotify As SortedList(Of String, SortedList(Of String, IAccountEventsNotify))
    Private _IDAccountNotify As Long

    ''' <summary>
    ''' Order listeners per broker, then per handle. Filled by AdviseOrderEvents and read by
    ''' NotifyOrderEvent.
    ''' </summary>
    Private mcolOrderNotify As SortedList(Of String, SortedList(Of String, IOrderEventsNotify))
    Private _IDOrderNotify As Long

    ''' <summary>
    ''' Order notification listeners per broker, then per handle. This is kept apart from the order
    ''' registry, so one object must advise both to receive both sets of events.
    ''' </summary>
    Private mcolOrderNotificationNotify As SortedList(Of String, SortedList(Of String, IOrderNotificationEventsNotify))
    Private _IDOrderNotificationNotify As Long

    ''' <summary>
    ''' Position listeners per broker, then per handle. Filled by AdvisePositionEvents and read by
    ''' NotifyPositionEvent.
    ''' </summary>
    Private mcolPositionNotify As SortedList(Of String, SortedList(Of String, IPositionEventsNotify))
    Private _IDPositionNotify As Long

    ''' <summary>
    ''' Every other method dereferences these five lists without a null check, so they must exist
    ''' from construction until Dispose. After Dispose sets them to Nothing, any further call fails
    ''' on the first lookup.
    ''' </summary>
    Public Sub New()
        mcolBrokerNotify = New SortedList(Of String, SortedList(Of String, IBrokerEventsNotify))
        mcolAccountNotify = New SortedList(Of String, SortedList(Of String, IAccountEventsNotify))
        mcolOrderNotify = New SortedList(Of String, SortedList(Of String, IOrderEventsNotify))
        mcolOrderNotificationNotify = New SortedList(Of String, SortedList(Of String, IOrderNotificationEventsNotify))
        mcolPositionNotify = New SortedList(Of String, SortedList(Of String, IPositionEventsNotify))
    End Sub

    ''' <summary>
    ''' Each value is mapped to one IBrokerEventsNotify member in NotifyBrokerEvent. A value with no
    ''' Case there would reach no listener, so adding a value here needs a matching Case.
    ''' </summary>
    Public Enum enuBrokerEvent
        enuConnect
        enuDisconnect
        enuLogon
        enuQuotesConnect
        enuQuotesDisconnect
        enuQuotesLogon
    End Enum

    ''' <summary>
    ''' Mapped one to one onto IAccountEventsNotify members by NotifyAccountEvent.
    ''' </summary>
    Public Enum enuAccountEvent
        enuAccountAdded
        enuAccountRemoved
        enuAccountUpdated
        enuAccountDefaultChanged
        enuAccountChanged
        enuEquityCurveUpdated
    End Enum

    ''' <summary>
    ''' Mapped onto IOrderEventsNotify members by NotifyOrderEvent. Note that enuOrderHistoryDeleted
    ''' is delivered to the OrderHistoryRemoved member.
    ''' </summary>
    Public Enum enuOrderEvent
        enuOrderAcknowledged
        enuOrderSubmitted
        enuOrderExecuting
        enuOrderExecuted
        enuOrderRemoved
        enuOrderHistoryAdded
        enuOrderHistoryDeleted
        enuOrderReplacePlaced
        enuOrderReplaceRejected
    End Enum

    ''' <summary>
    ''' Uses the same value names as enuOrderEvent but numbers them on its own. For example,
    ''' enuOrderSubmitted is 4 here but 1 in enuOrderEvent, so casting one enum to the other by
    ''' number picks the wrong event.
    ''' </summary>
    Public Enum enuOrderNotificationEvent
        enuOrderAcknowledged
        enuOrderRemoved
        enuOrderHistoryAdded
        enuOrderHistoryDeleted
        enuOrderSubmitted
    End Enum

    ''' <summary>
    ''' Mapped one to one onto IPositionEventsNotify members by NotifyPositionEvent.
    ''' </summary>
    Public Enum enuPositionEvent
        enuPositionAdded
        enuPositionRemoved
        enuPositionUpdated
        enuPositionUpdatedPL
        enuPositionHistoryAdded
        enuPositionHistoryUpdated
        enuPositionHistoryRemoved
    End Enum

    ''' <summary>
    ''' Drops the references to all five registries without calling anything on the listeners and
    ''' without clearing the inner lists. Any listener still referenced elsewhere simply stops
    ''' receiving events.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sEH As String = String.Empty

        Try
            mcolBrokerNotify = Nothing
            mcolAccountNotify = Nothing
            mcolOrderNotify = Nothing
            mcolPositionNotify = Nothing
            mcolOrderNotificationNotify = Nothing

            GC.SuppressFinalize(Me)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            ' Runs only when the When filter returns True. The filter is evaluated before the
            ' stack unwinds, so GetExceptionPointers still sees the live exception there.
            ' Exceptions the filter rejects propagate to the caller. Err.Number and
            ' Err.Description are set by the VB runtime when this catch is entered, and the text
            ' in sEH is appended after the stack trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the whole inner list for one broker from each of the five registries, whatever the
    ''' handles inside. Handles issued before this call become stale: passing them to an Unadvise
    ''' method later does nothing, because the broker key is gone. The counters are not reset, so
    ''' new handles never reuse old numbers. A Nothing broker key makes SortedList.ContainsKey throw
    ''' ArgumentNullException, which goes to the catch filter.
    ''' </summary>
    Public Sub UnadviseAll(ByVal sBroker As String)
        Dim sEH As String = String.Empty

        Try
            ' Checking ContainsKey first makes a broker that has never advised, or a repeated
            ' call, a no-op in that registry instead of a lookup failure.
            If mcolBrokerNotify.ContainsKey(sBroker) Then
                mcolBrokerNotify.Remove(sBroker)
            End If
            If mcolAccountNotify.ContainsKey(sBroker) Then
                mcolAccountNotify.Remove(sBroker)
            End If
            If mcolOrderNotify.ContainsKey(sBroker) Then
                mcolOrderNotify.Remove(sBroker)
            End If
            If mcolPositionNotify.ContainsKey(sBroker) Then
                mcolPositionNotify.Remove(sBroker)
            End If
            If mcolOrderNotificationNotify.ContainsKey(sBroker) Then
                mcolOrderNotificationNotify.Remove(sBroker)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

#Region "Broker Events"
    ''' <summary>
    ''' sHandle is an output parameter that the caller must keep in order to unadvise later. It is
    ''' built from the listener's Name and the counter: a listener named "Chart" registered when the
    ''' counter becomes 7 gets "Chart_7". The same object can be advised more than once, receives a
    ''' distinct handle each time, and is then called once per registration on every event.
    ''' </summary>
    Public Sub AdviseBrokerEvents(ByVal sBroker As String, ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
        Dim sEH As String = String.Empty

        Try
            ' The inner list is created before anything can fail, so if oNotify is Nothing and
            ' reading Name throws below, an empty inner list is left for the broker.
            If Not mcolBrokerNotify.ContainsKey(sBroker) Then
                mcolBrokerNotify.Add(sBroker, New SortedList(Of String, IBrokerEventsNotify))
            End If
            With mcolBrokerNotify(sBroker)
                ' The counter is incremented before the handle is built and before Add. A failure
                ' on the next lines therefore still uses up a number, and sHandle keeps whatever
                ' value the caller passed in.
                _IDBrokerNotify += 1
                sHandle = oNotify.Name & "_" & CStr(_IDBrokerNotify)
                .Add(sHandle, oNotify)
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Silently does nothing when the handle is Nothing, the broker is unknown, or the handle was
    ''' already removed. A caller can therefore unadvise twice, or unadvise after a failed Advise
    ''' left the handle unset.
    ''' </summary>
    Public Sub UnadviseBrokerEvents(ByVal sBroker As String, ByVal sHandle As String)
        Dim sEH As String = String.Empty

        Try
            ' A Nothing handle would make SortedList.ContainsKey throw ArgumentNullException, so
            ' it returns here first.
            If sHandle Is Nothing Then Exit Sub

            If mcolBrokerNotify.ContainsKey(sBroker) Then
                With mcolBrokerNotify(sBroker)
                    If .ContainsKey(sHandle) Then
                        .Remove(sHandle)
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
#End Region

#Region "Account Events"
    ''' <summary>
    ''' Same scheme as AdviseBrokerEvents, but with the account registry and its own counter. An
    ''' account handle and a broker handle can therefore carry the same number.
    ''' </summary>
    Public Sub AdviseAccountEvents(ByVal sBroker As String, ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If Not mcolAccountNotify.ContainsKey(sBroker) Then
                mcolAccountNotify.Add(sBroker, New SortedList(Of String, IAccountEventsNotify))
            End If
            With mcolAccountNotify(sBroker)
                _IDAccountNotify += 1
                ' Name() with parentheses is the same member read as Name in the other Advise
                ' methods, so handles have the same form.
                sHandle = oNotify.Name() & "_" & CStr(_IDAccountNotify)
                .Add(sHandle, oNotify)
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same no-op rules as UnadviseBrokerEvents: a Nothing handle, an unknown broker or an unknown
    ''' handle changes nothing.
    ''' </summary>
    Public Sub UnadviseAccountEvents(ByVal sBroker As String, ByVal sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If sHandle Is Nothing Then Exit Sub

            If mcolAccountNotify.ContainsKey(sBroker) Then
                With mcolAccountNotify(sBroker)
                    If .ContainsKey(sHandle) Then
                        .Remove(sHandle)
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
#End Region

#Region "Order Events"
    ''' <summary>
    ''' Registers an order listener for one broker and returns its handle in sHandle, in the form
    ''' Name_counter, using the order counter.
    ''' </summary>
    Public Sub AdviseOrderEvents(ByVal sBroker As String, ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If Not mcolOrderNotify.ContainsKey(sBroker) Then
                mcolOrderNotify.Add(sBroker, New SortedList(Of String, IOrderEventsNotify))
            End If
            With mcolOrderNotify(sBroker)
                _IDOrderNotify += 1
                sHandle = oNotify.Name & "_" & CStr(_IDOrderNotify)
                .Add(sHandle, oNotify)
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one order listener by broker and handle. The broker's inner list stays in place even
    ''' when it becomes empty.
    ''' </summary>
    Public Sub UnadviseOrderEvents(ByVal sBroker As String, ByVal sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If sHandle Is Nothing Then Exit Sub

            If mcolOrderNotify.ContainsKey(sBroker) Then
                With mcolOrderNotify(sBroker)
                    If .ContainsKey(sHandle) Then
                        .Remove(sHandle)
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
#End Region

#Region "Order Notification Events"
    ''' <summary>
    ''' Registers in the order notification registry, which is separate from the order registry. Its
    ''' handles come from _IDOrderNotificationNotify.
    ''' </summary>
    Public Sub AdviseOrderNotificationEvents(ByVal sBroker As String, ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If Not mcolOrderNotificationNotify.ContainsKey(sBroker) Then
                mcolOrderNotificationNotify.Add(sBroker, New SortedList(Of String, IOrderNotificationEventsNotify))
            End If
            With mcolOrderNotificationNotify(sBroker)
                _IDOrderNotificationNotify += 1
                sHandle = oNotify.Name & "_" & CStr(_IDOrderNotificationNotify)
                .Add(sHandle, oNotify)
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one order notification listener. A handle from AdviseOrderEvents will not match here
    ''' unless a string from the other registry happens to be equal.
    ''' </summary>
    Public Sub UnadviseOrderNotificationEvents(ByVal sBroker As String, ByVal sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If sHandle Is Nothing Then Exit Sub

            If mcolOrderNotificationNotify.ContainsKey(sBroker) Then
                With mcolOrderNotificationNotify(sBroker)
                    If .ContainsKey(sHandle) Then
                        .Remove(sHandle)
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
#End Region

#Region "Position Events"
    ''' <summary>
    ''' Registers a position listener for one broker. The handle has the form Name_counter, using
    ''' the position counter.
    ''' </summary>
    Public Sub AdvisePositionEvents(ByVal sBroker As String, ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If Not mcolPositionNotify.ContainsKey(sBroker) Then
                mcolPositionNotify.Add(sBroker, New SortedList(Of String, IPositionEventsNotify))
            End If
            With mcolPositionNotify(sBroker)
                _IDPositionNotify += 1
                sHandle = oNotify.Name & "_" & CStr(_IDPositionNotify)
                .Add(sHandle, oNotify)
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one position listener. Unknown brokers and handles are ignored, as in the other
    ''' Unadvise methods.
    ''' </summary>
    Public Sub UnadvisePositionEvents(ByVal sBroker As String, ByVal sHandle As String)
        Dim sEH As String = String.Empty

        Try
            If sHandle Is Nothing Then Exit Sub

            If mcolPositionNotify.ContainsKey(sBroker) Then
                With mcolPositionNotify(sBroker)
                    If .ContainsKey(sHandle) Then
                        .Remove(sHandle)
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' sAccountName is passed to every callback, bSucceeded only to the two logon callbacks, and
    ''' bAutoReconnect only to OnDisconnect. Callbacks run synchronously on the caller's thread, in
    ''' handle sort order rather than registration order. Under string comparison, "Chart_10" sorts
    ''' before "Chart_2", so the tenth registration is called before the second. A broker with no
    ''' registry entry returns without calling anything.
    ''' </summary>
    Public Sub NotifyBrokerEvent(ByVal sBroker As String, ByVal sAccountName As String, ByVal nBrokerEvent As enuBrokerEvent, ByVal bSucceeded As Boolean, ByVal bAutoReconnect As Boolean)
        Dim sEH As String = String.Empty

        Try
            If Not mcolBrokerNotify.ContainsKey(sBroker) Then
                Exit Sub
            Else
                With mcolBrokerNotify(sBroker)
                    ' The values are copied to a list so that a listener can Advise or Unadvise
                    ' from inside its callback. Changing the SortedList while enumerating it
                    ' directly would throw InvalidOperationException. As a result, a listener
                    ' removed during this loop still receives the current event, and one added
                    ' during it does not.
                    Dim colItemList = .Values.ToList()

                    For Each colItem As IBrokerEventsNotify In colItemList
                        ' The event is chosen inside the loop, but nBrokerEvent is the same on
                        ' every pass. If one listener throws, control leaves the loop for the
                        ' catch, and the listeners after it miss this event.
                        Select Case nBrokerEvent
                            Case enuBrokerEvent.enuConnect
                                colItem.OnConnect(sAccountName)
                            Case enuBrokerEvent.enuDisconnect
                                colItem.OnDisconnect(sAccountName, bAutoReconnect)
                            Case enuBrokerEvent.enuLogon
                                colItem.OnLogon(sAccountName, bSucceeded)
                            Case enuBrokerEvent.enuQuotesConnect
                                colItem.QuotesOnConnect(sAccountName)
                            Case enuBrokerEvent.enuQuotesDisconnect
                                colItem.QuotesOnDisconnect(sAccountName)
                            Case enuBrokerEvent.enuQuotesLogon
                                colItem.QuotesOnLogon(sAccountName, bSucceeded)
                        End Select
                    Next
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes oAccount unchanged to the member chosen by nAccountEvent on every account listener of
    ''' the broker, in handle sort order, working from a snapshot. An exception from one listener
    ''' ends delivery to the rest.
    ''' </summary>
    Public Sub NotifyAccountEvent(ByVal sBroker As String, ByVal nAccountEvent As enuAccountEvent, ByVal oAccount As IAccount)
        Dim sEH As String = String.Empty

        Try
            If Not mcolAccountNotify.ContainsKey(sBroker) Then
                Exit Sub
            Else
                With mcolAccountNotify(sBroker)
                    ' The snapshot lets callbacks advise or unadvise account listeners without
                    ' breaking this loop.
                    Dim colItemList = .Values.ToList()

                    For Each colItem As IAccountEventsNotify In colItemList
                        Select Case nAccountEvent
                            Case enuAccountEvent.enuAccountAdded
                                colItem.AccountAdded(oAccount)
                            Case enuAccountEvent.enuAccountDefaultChanged
                                colItem.AccountDefaultChanged(oAccount)
                            Case enuAccountEvent.enuAccountRemoved
                                colItem.AccountRemoved(oAccount)
                            Case enuAccountEvent.enuAccountUpdated
                                colItem.AccountUpdated(oAccount)
                            Case enuAccountEvent.enuAccountChanged
                                colItem.AccountChanged(oAccount)
                            Case enuAccountEvent.enuEquityCurveUpdated
                                colItem.EquityCurveUpdated(oAccount)
                        End Select
                    Next
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Delivers oOrder to every order listener of the broker, from a snapshot and in handle sort
    ''' order. A broker with no entry in the order registry returns at once.
    ''' </summary>
    Public Sub NotifyOrderEvent(ByVal sBroker As String, ByVal nOrderEvent As enuOrderEvent, ByVal oOrder As IOrder)
        Dim sEH As String = String.Empty

        Try
            If Not mcolOrderNotify.ContainsKey(sBroker) Then
                Exit Sub
            Else
                With mcolOrderNotify(sBroker)
                    Dim colItemList = .Values.ToList()

                    For Each colItem As IOrderEventsNotify In colItemList
                        Select Case nOrderEvent
                            Case enuOrderEvent.enuOrderAcknowledged
                                colItem.OrderAcknowledged(oOrder)
                            Case enuOrderEvent.enuOrderExecuted
                                colItem.OrderExecuted(oOrder)
                            Case enuOrderEvent.enuOrderExecuting
                                colItem.OrderExecuting(oOrder)
                            Case enuOrderEvent.enuOrderHistoryAdded
                                colItem.OrderHistoryAdded(oOrder)
                            Case enuOrderEvent.enuOrderRemoved
                                colItem.OrderRemoved(oOrder)
                            ' This enum value is named "Deleted" but reaches the listener's
                            ' OrderHistoryRemoved member.
                            Case enuOrderEvent.enuOrderHistoryDeleted
                                colItem.OrderHistoryRemoved(oOrder)
                            Case enuOrderEvent.enuOrderSubmitted
                                colItem.OrderSubmitted(oOrder)
                            Case enuOrderEvent.enuOrderReplacePlaced
                                colItem.OrderReplacePlaced(oOrder)
                            Case enuOrderEvent.enuOrderReplaceRejected
                                colItem.OrderReplaceRejected(oOrder)
                        End Select
                    Next
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Works like NotifyOrderEvent but over the separate notification registry and its enum.
    ''' Listeners that advised only for order events are not called here.
    ''' </summary>
    Public Sub NotifyOrderNotificationEvent(ByVal sBroker As String, ByVal nOrderEvent As enuOrderNotificationEvent, ByVal oOrder As IOrder)
        Dim sEH As String = String.Empty

        Try
            If Not mcolOrderNotificationNotify.ContainsKey(sBroker) Then
                Exit Sub
            Else
                With mcolOrderNotificationNotify(sBroker)
                    Dim colItemList = .Values.ToList()

                    For Each colItem As IOrderNotificationEventsNotify In colItemList
                        Select Case nOrderEvent
                            Case enuOrderNotificationEvent.enuOrderAcknowledged
                                colItem.OrderNotificationAcknowledged(oOrder)
                            Case enuOrderNotificationEvent.enuOrderRemoved
                                colItem.OrderNotificationRemoved(oOrder)
                            Case enuOrderNotificationEvent.enuOrderHistoryAdded
                                colItem.OrderNotificationHistoryAdded(oOrder)
                            Case enuOrderNotificationEvent.enuOrderHistoryDeleted
                                colItem.OrderNotificationHistoryDeleted(oOrder)
                            Case enuOrderNotificationEvent.enuOrderSubmitted
                                colItem.OrderNotificationSubmitted(oOrder)
                        End Select
                    Next
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Delivers oPosition to every position listener of the broker, from a snapshot and in handle
    ''' sort order. An exception from one listener skips the listeners after it.
    ''' </summary>
    Public Sub NotifyPositionEvent(ByVal sBroker As String, ByVal nPositionEvent As enuPositionEvent, ByVal oPosition As IPosition)
        Dim sEH As String = String.Empty

        Try
            If Not mcolPositionNotify.ContainsKey(sBroker) Then
                Exit Sub
            Else
                With mcolPositionNotify(sBroker)
                    ' Copying the values first keeps the loop valid if a callback advises or
                    ' unadvises position listeners.
                    Dim colItemList = .Values.ToList()

                    For Each colItem As IPositionEventsNotify In colItemList
                        Select Case nPositionEvent
                            Case enuPositionEvent.enuPositionAdded
                                colItem.PositionAdded(oPosition)
                            Case enuPositionEvent.enuPositionHistoryAdded
                                colItem.PositionHistoryAdded(oPosition)
                            Case enuPositionEvent.enuPositionHistoryRemoved
                                colItem.PositionHistoryRemoved(oPosition)
                            Case enuPositionEvent.enuPositionHistoryUpdated
                                colItem.PositionHistoryUpdated(oPosition)
                            Case enuPositionEvent.enuPositionRemoved
                                colItem.PositionRemoved(oPosition)
                            Case enuPositionEvent.enuPositionUpdated
                                colItem.PositionUpdated(oPosition)
                            Case enuPositionEvent.enuPositionUpdatedPL
                                colItem.PositionUpdatedPL(oPosition)
                        End Select
                    Next
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEH)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sEH, False)
        End Try
    End Sub

End Class
