' Keeps a stack of mouse-pointer states for a form, and passes progress and control calls from
' worker threads to a process-status object on the UI thread. Slot 0 of maMouse holds the default
' pointer. HourGlass, Busy, and the Pointer and MouseIcon setters each push a slot, done pops one,
' and UpdateMouse shows the top slot on mfrmMouseForm and tells each registered INSMouseCB
' listener. Dragging and DropSupported use the same stack to push a drag cursor or a resize
' pointer and pop it again, and the Locked flag freezes pushes, pops and refreshes, though Reset
' still applies. Each IOTProcessStatus call goes on to moProcess; when made off gfrmThreadSynch's
' thread, the method re-enters itself there, through InvokeSafe for reads and some commands and
' through BeginInvoke for the rest.
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modData
Imports EldeLin.modDelegates

''' <summary>
''' ComClass exposes the public members to COM under these class and interface GUIDs, so changing
''' either GUID cuts off COM clients built against the current ones.
''' </summary>
<ComClass("7428E2DB-D423-4999-9A33-B7E880504FC8", "487E4276-D787-4132-8560-274785EC6145")> _
Public Class CBusy
    Implements INSMouse
    Implements IOTProcessStatus

    ' Maximum time to wait when invoking threadsynch delegates
    Private Const TIMEOUT As Integer = 30000
    Private Const MAX_DEPTH As Integer = 500 'Maximum busy level

    ''' <summary>
    ''' Form whose MousePointer shows the top of the stack; when Nothing, only the listeners hear of
    ''' pointer changes.
    ''' </summary>
    Private mfrmMouseForm As INSMouseForm
    ''' <summary>
    ''' Index of the top stack slot; 0 means only the default is shown, and the push and pop paths
    ''' keep it between 0 and MAX_DEPTH.
    ''' </summary>
    Private mnIndex As Integer
    Private maMouse() As MouseType
    ''' <summary>
    ''' One stack entry. icMouseIcon is filled only by the MouseIcon setter and is cleared when done
    ''' pops the slot.
    ''' </summary>
    Private Structure MouseType
        Dim nMousePointer As enuMousePointers
        Dim icMouseIcon As Cursor
    End Structure

    ''' <summary>
    ''' True while a drag is in progress; starting one pushes a single slot and Dragging = False
    ''' pops it.
    ''' </summary>
    Private mbDragging As Boolean
    ''' <summary>
    ''' Picks the pointer a drag shows: the drag cursor when True, enuSizeNS when False.
    ''' </summary>
    Private mbDropSupported As Boolean
    ' The drag cursor, made from its resource on the first drag and kept for this object's life.
    Private moDragCursor As Cursor
    ''' <summary>
    ''' While True, the push and pop members and UpdateMouse return early; it is set only through
    ''' INSMouse.Locked.
    ''' </summary>
    Private mbLocked As Boolean
    ''' <summary>
    ''' Pointer-change listeners under caller-chosen keys; as a SortedList it notifies them in key
    ''' order.
    ''' </summary>
    Private mcolCBObjects As SortedList(Of String, INSMouseCB)

    Private msGameSymbol As String
    ''' <summary>
    ''' Target of every forwarded IOTProcessStatus call; while Nothing, those calls do nothing or
    ''' return the type's default.
    ''' </summary>
    Private moProcess As IOTProcessStatus
    ''' <summary>
    ''' Blocks ProcessMajor updates while True; it is checked before marshaling and again on the UI
    ''' thread.
    ''' </summary>
    Private mbProcessMajorLocked As Boolean

    ''' <summary>
    ''' A parameterless constructor is needed for COM to create the class.
    ''' </summary>
    Public Sub New()
        ' ReDim takes an upper bound, so this makes MAX_DEPTH + 1 slots (0 to 500): the default
        ' plus up to 500 pushed states, all starting as pointer 0 with no cursor.
        ReDim maMouse(MAX_DEPTH)
        mcolCBObjects = New SortedList(Of String, INSMouseCB)
    End Sub

    ''' <summary>
    ''' Shows the top slot. It writes the pointer to the form only when the value differs, then
    ''' calls UpdatePointer on every listener even when nothing changed. A listener must not call
    ''' AddNotify or RemoveNotify from UpdatePointer, because changing a SortedList while it is
    ''' being enumerated throws.
    ''' </summary>
    Private Sub UpdateMouse()

        Dim oNotifyCB As INSMouseCB

        If Not mbLocked Then
            With maMouse(mnIndex)
                If Not mfrmMouseForm Is Nothing Then
                    If Not mfrmMouseForm.MousePointer = .nMousePointer Then
                        mfrmMouseForm.MousePointer = .nMousePointer
                    End If
                End If

                If mnIndex = 0 Then
                    If Not mfrmMouseForm Is Nothing Then
                        mfrmMouseForm.MousePointer = maMouse(0).nMousePointer
                    End If
                End If

                For Each oNotifyCB In Me.mcolCBObjects.Values
                    oNotifyCB.UpdatePointer(maMouse(mnIndex).nMousePointer)
                Next

            End With
        End If

    End Sub

#Region " INSMouse Members "

    ''' <summary>
    ''' Slot 0 of the stack. Setting it refreshes the display only when nothing is pushed: with
    ''' mnIndex = 2, the new default appears only after two done calls bring the index back to 0.
    ''' </summary>
    Public Property DefaultMousePointer() As enuMousePointers
        Get
            Dim sWhere As String = String.Empty
            Try
                Return maMouse(0).nMousePointer
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal nPointer As enuMousePointers)
            Me.maMouse(0).nMousePointer = nPointer
            If Me.mnIndex = 0 Then UpdateMouse()
        End Set
    End Property

    ''' <summary>
    ''' Empties the whole stack at once and zeroes the default, and it does this even while Locked
    ''' is set. It writes the form pointer directly without UpdateMouse, so listeners are not told,
    ''' and icMouseIcon in higher slots keeps its value.
    ''' </summary>
    Public Sub Reset()
        Dim sWhere As String = String.Empty
        Try
            Me.mnIndex = 0
            Me.maMouse(0).nMousePointer = 0
            If Not Me.mfrmMouseForm Is Nothing Then
                Me.mfrmMouseForm.MousePointer = 0
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pops one slot, dropping its cursor reference, then refreshes. At depth 0 nothing is popped,
    ''' but the refresh and the listener calls still run. Each push needs exactly one matching done.
    ''' </summary>
    Public Sub done()
        Dim sWhere As String = String.Empty
        Try
            If mbLocked Then Exit Sub
            If Me.mnIndex > 0 Then
                With Me.maMouse(mnIndex)
                    .icMouseIcon = Nothing
                    Me.mnIndex = Me.mnIndex - 1
                End With
            End If

            UpdateMouse()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same effect as HourGlass, which repeats this lock check.
    ''' </summary>
    Public Sub Busy()
        Dim sWhere As String = String.Empty
        Try
            If mbLocked Then Exit Sub

            HourGlass()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub

    ''' <summary>
    ''' True while any slot is pushed, whether an hourglass, a custom pointer or a drag cursor, not
    ''' only after Busy.
    ''' </summary>
    Public ReadOnly Property IsBusy() As Boolean
        Get
            Dim sWhere As String = String.Empty
            Try
                Return (Me.mnIndex > 0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Pushes an hourglass slot. At MAX_DEPTH the push is dropped without notice: at mnIndex 500 a
    ''' further HourGlass does nothing, yet its matching done pops slot 500, which an earlier caller
    ''' pushed.
    ''' </summary>
    Public Sub HourGlass()
        Dim sWhere As String = String.Empty
        Try
            If mbLocked Then Exit Sub

            If Me.mnIndex < MAX_DEPTH Then
                Me.mnIndex = Me.mnIndex + 1
                Me.maMouse(mnIndex).nMousePointer = enuMousePointers.enuHourGlass
                UpdateMouse()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reading returns the top slot. Setting pushes a new slot rather than replacing the top, so
    ''' each set needs its own done: from depth 0, HourGlass gives 1, Pointer = p gives 2, and two
    ''' done calls return to the default.
    ''' </summary>
    Public Property Pointer() As enuMousePointers
        Get
            Dim sWhere As String = String.Empty
            Try
                Return Me.maMouse(mnIndex).nMousePointer
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal nMousePointer As enuMousePointers)
            If mbLocked Then Exit Property

            If Me.mnIndex < MAX_DEPTH Then
                Me.mnIndex = Me.mnIndex + 1
                Me.maMouse(mnIndex).nMousePointer = nMousePointer
                UpdateMouse()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the top slot's cursor, which is Nothing unless that slot came from this
    ''' setter. The setter pushes one slot, like Pointer.
    ''' </summary>
    Public Property MouseIcon() As Cursor
        Get
            Dim sWhere As String = String.Empty
            Try
                Return maMouse(mnIndex).icMouseIcon
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal oIcon As Cursor)
            If mbLocked Then Exit Property

            If Me.mnIndex < MAX_DEPTH Then
                Me.mnIndex = Me.mnIndex + 1
                ' The form and listeners receive only enuCustom; the cursor object itself is reachable
                ' only through the MouseIcon getter.
                Me.maMouse(mnIndex).nMousePointer = enuMousePointers.enuCustom
                Me.maMouse(mnIndex).icMouseIcon = oIcon
                UpdateMouse()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The MemoryStream wraps the resource bytes and is disposed once the Cursor has been built
    ''' from it.
    ''' </summary>
    Private ReadOnly Property DragCursor() As Cursor
        Get
            If moDragCursor Is Nothing Then
                Using ms As New MemoryStream(My.Resources.FL_DragSymbolCursor)
                    moDragCursor = New Cursor(ms)
                End Using
            End If
            Return moDragCursor
        End Get
    End Property

    ''' <summary>
    ''' Starting a drag pushes one slot through MouseIcon or Pointer, and ending it calls done.
    ''' Setting the value it already has leaves the stack alone, so repeated True sets do not pile
    ''' up slots.
    ''' </summary>
    Public Property Dragging() As Boolean
        Get
            Dim sWhere As String = String.Empty
            Try
                Return mbDragging
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal bDragging As Boolean)
            If mbDragging <> bDragging Then
                If bDragging Then
                    If mbDropSupported Then
                        Me.MouseIcon = DragCursor
                    Else
                        Pointer = enuMousePointers.enuSizeNS
                    End If

                Else
                    done()
                End If
            End If

            ' The flag is stored even when Locked turned the push into a no-op.
            mbDragging = bDragging
        End Set
    End Property

    ''' <summary>
    ''' During a drag, a change pops the current drag slot and pushes the other pointer, so the
    ''' depth ends where it began: at depth 3, done gives 2 and the push returns to 3 with the new
    ''' pointer. Outside a drag only the flag changes.
    ''' </summary>
    Public Property DropSupported() As Boolean
        Get
            Dim sWhere As String = String.Empty
            Try
                Return mbDropSupported
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal bDropSupported As Boolean)
            ' Comparison binds tighter than And, so this reads as mbDragging And (mbDropSupported
            ' <> bDropSupported).
            If mbDragging And mbDropSupported <> bDropSupported Then
                done()
                If bDropSupported Then
                    Me.MouseIcon = DragCursor
                Else
                    Pointer = enuMousePointers.enuSizeNS
                End If
            End If

            mbDropSupported = bDropSupported
        End Set
    End Property

    ''' <summary>
    ''' Setting a form does not redraw it. The form picks up the stack top on the next push or pop,
    ''' or on a DefaultMousePointer change at depth 0.
    ''' </summary>
    Public Property MouseForm() As INSMouseForm
        Get
            Dim sWhere As String = String.Empty
            Try
                Return mfrmMouseForm
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal frmForm As INSMouseForm)
            mfrmMouseForm = frmForm
        End Set
    End Property

    ''' <summary>
    ''' A key already present is ignored and the first listener stays. A new listener is not called
    ''' when it registers, only on the next UpdateMouse.
    ''' </summary>
    Public Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
        Dim sWhere As String = String.Empty
        Try
            If Not mcolCBObjects.ContainsKey(sKey) Then
                mcolCBObjects.Add(sKey, oMouseCB)

            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keys not present are ignored.
    ''' </summary>
    Public Sub RemoveNotify(ByVal sKey As String)
        Dim sWhere As String = String.Empty
        Try
            If mcolCBObjects.ContainsKey(sKey) Then
                mcolCBObjects.Remove(sKey)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
        End Try
    End Sub


    ''' <summary>
    ''' moProcess is read each time a call runs, so calls already queued with BeginInvoke go to
    ''' whatever target is set when they execute.
    ''' </summary>
    Public Property UIProcessStatus() As IOTProcessStatus
        Get
            Dim sWhere As String = String.Empty
            Try
                Return moProcess
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal oUIProcessStatus As IOTProcessStatus)
            moProcess = oUIProcessStatus
        End Set
    End Property

    ''' <summary>
    ''' Public wrapper. Unlike IOTProcessStatus.ProcessMajor, its setter relies only on the lock
    ''' check inside ProcessMajorSet.
    ''' </summary>
    Public Property ProcessMajor() As String
        Get
            Dim sWhere As String = String.Empty
            Try
                Return ProcessMajorGet()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal sProcessMajor As String)
            ProcessMajorSet(sProcessMajor)
        End Set
    End Property

    ''' <summary>
    ''' Off the UI thread, it re-enters itself through InvokeSafe with TIMEOUT and an empty-string
    ''' default, so moProcess is read on gfrmThreadSynch's thread. With no target it returns an
    ''' empty string without marshaling.
    ''' </summary>
    Private Function ProcessMajorGet() As String
        If moProcess Is Nothing Then
            Return ""

        Else
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetString(AddressOf ProcessMajorGet), New Object() {}, TIMEOUT, "")
            Else
                Return moProcess.ProcessMajor
            End If
        End If
    End Function

    ''' <summary>
    ''' Off the UI thread it queues itself with BeginInvoke and returns at once. The queued call
    ''' repeats the target and lock checks, so a lock taken before it runs drops the value. On the
    ''' UI thread it writes only when the text differs, which spares the target a redundant set.
    ''' </summary>
    Private Sub ProcessMajorSet(ByVal sProcessMajor As String)
        If Not moProcess Is Nothing AndAlso Not mbProcessMajorLocked Then

            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf ProcessMajorSet), New Object() {sProcessMajor})
            Else
                If moProcess.ProcessMajor <> sProcessMajor Then
                    moProcess.ProcessMajor = sProcessMajor
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps to the target's ProcessPercent, the same value IOTProcessStatus.ProcessPercent uses.
    ''' </summary>
    Public Property ProcessMajorPercent() As Single
       Get
            Dim sWhere As String = String.Empty
            Try
                Return ProcessMajorPercentGet()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sWhere)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sWhere, False)
            End Try
        End Get
        Set(ByVal fProcessMajorPercent As Single)
            ProcessMajorPercentSet(fProcessMajorPercent)
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 with no target; off the UI thread it reads through InvokeSafe with a 0 default.
    ''' </summary>
    Private Function ProcessMajorPercentGet() As Single
        If moProcess Is Nothing Then
            Return 0

        Else
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetSingle(AddressOf ProcessMajorPercentGet), New Object() {}, TIMEOUT, 0.0F)

            Else
                Return moProcess.ProcessPercent
            End If
        End If

    End Function

    ''' <summary>
    ''' Posted with BeginInvoke off the UI thread, so the caller does not wait for the value to
    ''' reach the target.
    ''' </summary>
    Private Sub ProcessMajorPercentSet(ByVal fProcessMajorPercent As Single)
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubSingle(AddressOf ProcessMajorPercentSet), New Object() {fProcessMajorPercent})
            Else
                moProcess.ProcessPercent = fProcessMajorPercent

            End If
        End If
    End Sub

#End Region

#Region " INSMouse related methods "
    ''' <summary>
    ''' Each explicit interface member routes to the public member of the same name, so interface
    ''' callers and COM callers share one stack. Locked is the only one with no public counterpart.
    ''' </summary>
    Private Sub INSMouse_Busy() Implements EldeLin.INSMouse.Busy
        Me.Busy()
    End Sub

    Private Sub INSMouse_done() Implements EldeLin.INSMouse.Done
        Me.done()
    End Sub

    Private Property INSMouse_MouseIcon() As System.Windows.Forms.Cursor Implements EldeLin.INSMouse.MouseIcon
        Get
            Return Me.MouseIcon
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            Me.MouseIcon = Value
        End Set
    End Property

    Private Sub INSMouse_Reset() Implements EldeLin.INSMouse.Reset
        Me.Reset()
    End Sub

    Private Sub INSMouse_HourGlass() Implements EldeLin.INSMouse.HourGlass
        Me.HourGlass()
    End Sub

    Private Property INSMouse_DefaultMousePointer() As EldeLin.enuMousePointers Implements EldeLin.INSMouse.DefaultMousePointer
        Get
            Return Me.DefaultMousePointer
        End Get
        Set(ByVal Value As EldeLin.enuMousePointers)
            Me.DefaultMousePointer = Value
        End Set
    End Property

    Private Property INSMouse_Pointer() As EldeLin.enuMousePointers Implements EldeLin.INSMouse.Pointer
        Get
            Return Me.Pointer
        End Get
        Set(ByVal Value As EldeLin.enuMousePointers)
            Me.Pointer = Value
        End Set
    End Property

    Private Property INSMouse_Dragging() As Boolean Implements EldeLin.INSMouse.Dragging
        Get
            Return Me.Dragging
        End Get
        Set(ByVal Value As Boolean)
            Me.Dragging = Value
        End Set
    End Property

    Private Property INSMouse_DropSupported() As Boolean Implements EldeLin.INSMouse.DropSupported
        Get
            Return Me.DropSupported
        End Get
        Set(ByVal Value As Boolean)
            Me.DropSupported = Value
        End Set
    End Property

    Private Sub INSMouse_AddNotify(ByVal obj As INSMouseCB, ByVal sKey As String) Implements INSMouse.AddNotify
        Me.AddNotify(obj, sKey)
    End Sub

    Private Sub INSMouse_RemoveNotify(ByVal sKey As String) Implements INSMouse.RemoveNotify
        Me.RemoveNotify(sKey)
    End Sub

    ''' <summary>
    ''' While True, pushes and pops made in the meantime are lost rather than queued. Clearing the
    ''' flag does not redraw; the display changes on the next push or pop.
    ''' </summary>
    Private Property INSMouse_Locked() As Boolean Implements INSMouse.Locked
        Get
            Return mbLocked
        End Get
        Set(ByVal value As Boolean)
            mbLocked = value
        End Set
    End Property
#End Region

#Region " Delegate IOTProcessStatus "
    ''' <summary>
    ''' Each member in this region follows one pattern: with no target it does nothing, off the UI
    ''' thread it re-enters itself on gfrmThreadSynch, and on that thread it calls moProcess. Timing
    ''' and message notifications like this one are posted and return at once.
    ''' </summary>
    Private Sub IOTProcessStatus_AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_AnalyzeTime), New Object() {nNumMiliSeconds})
            Else
                moProcess.AnalyzeTime(nNumMiliSeconds)
            End If
        End If
    End Sub

    Private Sub IOTProcessStatus_PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_PatternsTime), New Object() {nNumMiliSeconds})
            Else
                moProcess.PatternsTime(nNumMiliSeconds)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses InvokeSafe rather than BeginInvoke, so the caller waits for the UI-thread call, bounded
    ''' by TIMEOUT.
    ''' </summary>
    Private Sub IOTProcessStatus_CancelProcess() Implements IOTProcessStatus.CancelProcess
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New DelegateThreadSynchSub(AddressOf IOTProcessStatus_CancelProcess), New Object() {}, TIMEOUT, Nothing)
            Else
                moProcess.CancelProcess()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posted, so the stats reach the target after this returns.
    ''' </summary>
    Private Sub IOTProcessStatus_DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf IOTProcessStatus_DebugStats), New Object() {sStats})
            Else
                moProcess.DebugStats(sStats)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posted like DebugStats; the worker carries on without waiting for the message to be shown.
    ''' </summary>
    Private Sub IOTProcessStatus_ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf IOTProcessStatus_ProcessError), New Object() {sErrorMessage})
            Else
                moProcess.ProcessError(sErrorMessage)
            End If
        End If
    End Sub

    Private Property IOTProcessStatus_ProcessIsCancelable() As Boolean Implements EldeLin.IOTProcessStatus.ProcessIsCancelable
        Get
            Return ProcessIsCancelableGet()
        End Get
        Set(ByVal value As Boolean)
            ProcessIsCancelableSet(value)
        End Set
    End Property

    ''' <summary>
    ''' With no target the If falls through and the function returns False, the Boolean default.
    ''' </summary>
    Private Function ProcessIsCancelableGet() As Boolean
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetBoolean(AddressOf ProcessIsCancelableGet), New Object() {}, TIMEOUT, False)
            Else
                Return moProcess.ProcessIsCancelable()
            End If
        End If
    End Function

    ''' <summary>
    ''' Waits through InvokeSafe, bounded by TIMEOUT, rather than posting.
    ''' </summary>
    Private Sub ProcessIsCancelableSet(ByVal bCancelable As Boolean)
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New DelegateThreadSynchSubBoolean(AddressOf ProcessIsCancelableSet), New Object() {bCancelable}, TIMEOUT, False)
            Else
                moProcess.ProcessIsCancelable() = bCancelable
            End If
        End If
    End Sub

    Private Property IOTProcessStatus_ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
        Get
            Return ProcessIsCanceledGet()
        End Get
        Set(ByVal Value As Boolean)
            ProcessIsCanceledSet(Value)
        End Set
    End Property

    ''' <summary>
    ''' Read synchronously, so a worker polling for cancellation gets the target's current flag;
    ''' returns False with no target.
    ''' </summary>
    Private Function ProcessIsCanceledGet() As Boolean
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetBoolean(AddressOf ProcessIsCanceledGet), New Object() {}, TIMEOUT, False)
            Else
                Return moProcess.ProcessIsCanceled
            End If
        End If
    End Function

    ''' <summary>
    ''' Synchronous like ProcessIsCancelableSet.
    ''' </summary>
    Private Sub ProcessIsCanceledSet(ByVal bCancelled As Boolean)
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New DelegateThreadSynchSubBoolean(AddressOf ProcessIsCanceledSet), New Object() {bCancelled}, TIMEOUT, Nothing)
            Else
                moProcess.ProcessIsCanceled = bCancelled
            End If
        End If
    End Sub

    Private Property IOTProcessStatus_ProcessIsDone() As Boolean Implements EldeLin.IOTProcessStatus.ProcessIsDone
        Get
            Return ProcessIsDoneGet()
        End Get
        Set(ByVal value As Boolean)
            ProcessIsDoneSet(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns False with no target, through the same fall-through as the other Boolean getters.
    ''' </summary>
    Private Function ProcessIsDoneGet() As Boolean
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetBoolean(AddressOf ProcessIsDoneGet), New Object() {}, TIMEOUT, False)
            Else
                Return moProcess.ProcessIsDone
            End If
        End If
    End Function

    ''' <summary>
    ''' Unlike the other Boolean setters in this region, this one posts with BeginInvoke and does
    ''' not wait.
    ''' </summary>
    Private Sub ProcessIsDoneSet(ByVal bDone As Boolean)
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubBoolean(AddressOf ProcessIsDoneSet), New Object() {bDone})
            Else
                moProcess.ProcessIsDone() = bDone
            End If
        End If
    End Sub

    ''' <summary>
    ''' The lock is checked here before marshaling, and ProcessMajorSet checks it again on the UI
    ''' thread.
    ''' </summary>
    Private Property IOTProcessStatus_ProcessMajor() As String Implements EldeLin.IOTProcessStatus.ProcessMajor
        Get
            Return ProcessMajor()
        End Get
        Set(ByVal value As String)
            If Not mbProcessMajorLocked Then ProcessMajor = value
        End Set
    End Property

    ''' <summary>
    ''' Local flag only; moProcess never sees it.
    ''' </summary>
    Private Property IOTProcessStatus_LockProcessMajor() As Boolean Implements EldeLin.IOTProcessStatus.LockProcessMajor
        Get
            Return mbProcessMajorLocked
        End Get
        Set(ByVal value As Boolean)
            mbProcessMajorLocked = value
        End Set
    End Property

    Private Property IOTProcessStatus_ProcessMinorPercent() As Single Implements EldeLin.IOTProcessStatus.ProcessMinorPercent
        Get
            Return ProcessMinorPercentGet()
        End Get
        Set(ByVal value As Single)
            ProcessMinorPercentSet(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 with no target; off the UI thread it reads through InvokeSafe with a 0 default.
    ''' </summary>
    Private Function ProcessMinorPercentGet() As Single
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                Return gfrmThreadSynch.InvokeSafe(New DelegateGetSingle(AddressOf ProcessMinorPercentGet), New Object() {}, TIMEOUT, 0.0F)
            Else
                Return moProcess.ProcessMinorPercent
            End If
        End If
    End Function

    ''' <summary>
    ''' Posted, so the worker is not held up by progress updates.
    ''' </summary>
    Private Sub ProcessMinorPercentSet(ByVal fPercent As Single)
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubSingle(AddressOf ProcessMinorPercentSet), New Object() {fPercent})
            Else
                moProcess.ProcessMinorPercent() = fPercent
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shares the major-percent path, so ProcessPercent and ProcessMajorPercent are one value on
    ''' the target.
    ''' </summary>
    Private Property IOTProcessStatus_ProcessPercent() As Single Implements EldeLin.IOTProcessStatus.ProcessPercent
        Get
            Return ProcessMajorPercentGet()
        End Get
        Set(ByVal value As Single)
            ProcessMajorPercentSet(value)
        End Set
    End Property

    ''' <summary>
    ''' Posted like the other timing notifications.
    ''' </summary>
    Private Sub IOTProcessStatus_RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_RTTimeSinceLastUpdate), New Object() {nNumSecond})
            Else
                moProcess.RTTimeSinceLastUpdate(nNumSecond)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Synchronous through InvokeSafe, so the caller waits for the pause call to run, bounded by
    ''' TIMEOUT.
    ''' </summary>
    Private Sub IOTProcessStatus_PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New DelegateThreadSynchSubBoolean(AddressOf IOTProcessStatus_PauseQueue), New Object() {bPause}, TIMEOUT, Nothing)
            Else
                moProcess.PauseQueue(bPause)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pumps messages only when already on gfrmThreadSynch's thread and does nothing from a worker.
    ''' bPauseQueue is not used, and this runs even with no target.
    ''' </summary>
    Private Sub IOTProcessStatus_DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
        If Not gfrmThreadSynch.InvokeRequired Then
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Synchronous like PauseQueue.
    ''' </summary>
    Private Sub IOTProcessStatus_PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
        If Not moProcess Is Nothing Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New DelegateThreadSynchSubBoolean(AddressOf IOTProcessStatus_PauseDataServer), New Object() {bPause}, TIMEOUT, Nothing)

            Else
                moProcess.PauseDataServer(bPause)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stored and returned here only; moProcess never sees it.
    ''' </summary>
    Private Property IOTProcessStatus_GameSymbol() As String Implements EldeLin.IOTProcessStatus.GameSymbol
        Get
            Return msGameSymbol
        End Get
        Set(ByVal Value As String)
            msGameSymbol = Value
        End Set
    End Property

#End Region

End Class
