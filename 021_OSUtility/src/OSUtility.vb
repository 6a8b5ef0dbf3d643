''' <summary>
''' Provides a reader/writer lock with per-call timeouts and a key-sorted collection; the two
''' classes are independent and share no state. CNSLock turns a failed or timed-out acquire into a
''' rethrown exception, and callers pair each acquire with the matching release on the same thread.
''' CNSCollection forwards every member to an inner SortedList; most members log exceptions the
''' EldeLin filter accepts and return a default instead of throwing. Because the list stays ordered
''' by key, index-based members follow sorted order and shift whenever keys are added or removed.
''' </summary>
Public Class CNSLock
    ''' <summary>
    ''' SupportsRecursion lets a thread re-enter a lock it already holds, and take a read lock while
    ''' holding the write lock; taking the write lock while holding only a read lock still throws.
    ''' </summary>
    Private moLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)
    Private msPerfCategory As String
    Private msName As String
    ''' <summary>
    ''' Timeout in milliseconds used by the parameterless acquire overloads; -1 waits forever and 0
    ''' tries once.
    ''' </summary>
    Private mnTimeout As Integer

    Public Sub New(ByVal sPerfCategory As String, ByVal sName As String, ByVal nTimeout As Integer)
        msPerfCategory = sPerfCategory
        msName = sName
        mnTimeout = nTimeout
    End Sub

    ''' <summary>
    ''' The name is only stored and returned here; the lock itself does not use it.
    ''' </summary>
    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Public Sub AcquireReaderLock()
        AcquireReaderLock(mnTimeout)
    End Sub

    ''' <summary>
    ''' A timeout becomes an Exception with the message Timeout. Any exception from TryEnterReadLock
    ''' itself, such as a negative timeout other than -1, takes the same path. Throw then rethrows
    ''' it with its original stack after SetDeadlockCounter runs.
    ''' </summary>
    Public Sub AcquireReaderLock(ByVal nTimeout As Integer)
        Try
            If Not moLock.TryEnterReadLock(nTimeout) Then
                Throw New Exception("Timeout")
            End If
        Catch ex As Exception
            SetDeadlockCounter()
            Throw
        End Try
    End Sub

    Public Sub ReleaseReaderLock()
        ' The held check turns a release without a prior acquire into a no-op rather than a
        ' SynchronizationLockException. Each call exits one level, so a thread that entered twice
        ' must release twice.
        If moLock.IsReadLockHeld() Then
            moLock.ExitReadLock()
        End If
    End Sub

    Public Sub AcquireWriterLock()
        AcquireWriterLock(mnTimeout)
    End Sub

    ''' <summary>
    ''' Uses the same timeout handling as the reader overload. A thread holding only the read lock
    ''' gets a LockRecursionException here even under SupportsRecursion, and that is rethrown too.
    ''' </summary>
    Public Sub AcquireWriterLock(ByVal nTimeout As Integer)
        Try
            If Not moLock.TryEnterWriteLock(nTimeout) Then
                Throw New Exception("Timeout")
            End If
        Catch ex As Exception
            SetDeadlockCounter()
            Throw
        End Try
    End Sub

    Public Sub ReleaseWriterLock()
        If moLock.IsWriteLockHeld() Then
            moLock.ExitWriteLock()
        End If
    End Sub

    ''' <summary>
    ''' Releases at most one level of each lock the calling thread holds; deeper recursive holds
    ''' remain.
    ''' </summary>
    Public Sub ReleaseAll()
        ReleaseReaderLock()
        ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' Prefixes the format string with the source and a colon, and passes the arguments on
    ''' unchanged to EldeLin.Log.
    ''' </summary>
    Private Shared Sub LogWarning(ByVal sSource As String, ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        ' ** Record a warning in the log
        EldeLin.Log(sSource & ": " & sFormat, aoArg)
    End Sub

    Private Sub SetDeadlockCounter()

    End Sub
End Class

''' <summary>
''' Only the two Item setters lack a try block, so their exceptions always reach the caller, while
''' the other members may log and swallow theirs.
''' </summary>
Public Class CNSCollection
    Implements EldeLin.INSCollection, System.Collections.ICollection

    ''' <summary>
    ''' Uses the default comparer, so keys must be non-null and comparable with each other, in
    ''' practice all of one IComparable type.
    ''' </summary>
    Private moCollection As SortedList

    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()

        moCollection = New SortedList()
    End Sub

    ''' <summary>
    ''' A duplicate or null key makes SortedList.Add throw; if the filter accepts that exception, it
    ''' is logged and the entry is simply not added.
    ''' </summary>
    Public Sub Add(ByVal oKey As Object, ByVal oValue As Object) Implements EldeLin.INSCollection.Add

        Dim sTrace As String = String.Empty

        Try

            ' ** Behave just like ordinary Add
            moCollection.Add(oKey, oValue)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            ' Inside a Catch, Err.Number and Err.Description reflect this exception; the trace
            ' text filled in by the filter is appended after the managed stack trace.
            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass may extend clearing; the base empties the list and keeps its
    ''' capacity.
    ''' </summary>
    Public Overridable Sub Clear() Implements EldeLin.INSCollection.Clear

        Dim sTrace As String = String.Empty

        Try

            moCollection.Clear()

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' SortedList.Contains tests keys, not values, so the argument must be a key; a null one
    ''' throws, and a logged failure returns False.
    ''' </summary>
    Public Function Contains(ByVal oValue As Object) As Boolean Implements EldeLin.INSCollection.Contains

        Dim bRet As Boolean
        Dim sTrace As String = String.Empty

        Try

            bRet = moCollection.Contains(oValue)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

        Return bRet
    End Function

    Public ReadOnly Property Count() As Integer _
        Implements EldeLin.INSCollection.Count, System.Collections.ICollection.Count
        Get

            Dim nRet As Integer
            Dim sTrace As String = String.Empty

            Try

                nRet = moCollection.Count

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return nRet
        End Get
    End Property

    ''' <summary>
    ''' Index 0 is the entry with the smallest key. An index outside 0 to Count - 1 throws, and once
    ''' that is logged the getter returns Nothing. The setter replaces only the value at that
    ''' position, leaving the key and the order unchanged.
    ''' </summary>
    Public Property Item(ByVal nIndex As Integer) As Object Implements EldeLin.INSCollection.Item
        Get

            Dim oRet As Object
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.GetByIndex(nIndex)

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
        Set(ByVal oValue As Object)

            ' ** Behave just like ordinary collection
            moCollection.SetByIndex(nIndex, oValue)
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing for a missing key, which looks the same as a stored Nothing. The
    ''' setter adds a missing key or overwrites an existing one, so unlike Add it never fails on
    ''' duplicates.
    ''' </summary>
    Public Property Item(ByVal oKey As Object) As Object Implements EldeLin.INSCollection.Item
        Get

            Dim oRet As Object
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.Item(oKey)

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
        Set(ByVal oValue As Object)

            ' ** Behave just like ordinary collection
            moCollection.Item(oKey) = oValue
        End Set
    End Property

    ''' <summary>
    ''' Key at a sorted position; pair it with Item(nIndex) to walk entries by index.
    ''' </summary>
    Public ReadOnly Property Key(ByVal nIndex As Integer) As Object Implements EldeLin.INSCollection.Key
        Get

            Dim oRet As Object
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.GetKey(nIndex)

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
    End Property

    ''' <summary>
    ''' Later entries shift down one place: removing index 0 from keys A, B, C leaves B at 0, so a
    ''' forward loop removing by index skips entries.
    ''' </summary>
    Public Sub Remove(ByVal nIndex As Integer) Implements EldeLin.INSCollection.Remove

        Dim sTrace As String = String.Empty

        Try

            moCollection.RemoveAt(nIndex)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' A missing key is a no-op. An Integer argument binds to the index overload above, so an
    ''' Integer key must be passed typed as Object to reach this one.
    ''' </summary>
    Public Sub Remove(ByVal oKey As Object) Implements EldeLin.INSCollection.Remove

        Dim sTrace As String = String.Empty

        Try

            moCollection.Remove(oKey)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' SortedList.CopyTo writes DictionaryEntry pairs in key order, starting at nIndex; the target
    ''' must have room for Count elements from that point.
    ''' </summary>
    Public Sub CopyTo(ByVal Array As System.Array, ByVal nIndex As Integer) _
        Implements System.Collections.ICollection.CopyTo

        Dim sTrace As String = String.Empty

        Try

            moCollection.CopyTo(Array, nIndex)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Reports the inner list's flag, which is False for a plain SortedList; the wrapper adds no
    ''' locking of its own.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean _
        Implements System.Collections.ICollection.IsSynchronized
        Get

            Dim bRet As Boolean
            Dim sTrace As String = String.Empty

            Try

                bRet = moCollection.IsSynchronized

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return bRet
        End Get
    End Property

    ''' <summary>
    ''' Since no member here locks, locking this object is how callers can serialise access to the
    ''' inner list.
    ''' </summary>
    Public ReadOnly Property SyncRoot() As Object _
        Implements System.Collections.ICollection.SyncRoot
        Get

            Dim oRet As Object
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.SyncRoot

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
    End Property

    ''' <summary>
    ''' Yields DictionaryEntry items in key order; changing the collection during enumeration makes
    ''' the enumerator throw on its next move.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator

        Dim oRet As System.Collections.IEnumerator
        Dim sTrace As String = String.Empty

        Try

            oRet = moCollection.GetEnumerator()

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

        Return oRet
    End Function

    ''' <summary>
    ''' Gives -1 for an absent key, but a logged exception, such as from a null key, gives 0, the
    ''' same as the first position.
    ''' </summary>
    Public Function IndexOfKey(ByVal oKey As Object) As Integer Implements EldeLin.INSCollection.IndexOfKey

        Dim nRet As Integer
        Dim sTrace As String = String.Empty

        Try

            nRet = moCollection.IndexOfKey(oKey)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

        Return nRet
    End Function

    ''' <summary>
    ''' Returns a live read-only view in key order that reflects later changes, rather than a
    ''' snapshot.
    ''' </summary>
    Public ReadOnly Property Values() As System.Collections.ICollection Implements EldeLin.INSCollection.Values
        Get

            Dim oRet As System.Collections.ICollection
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.Values

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
    End Property

    ''' <summary>
    ''' Same kind of live, read-only, sorted view as Values, over the keys.
    ''' </summary>
    Public ReadOnly Property Keys() As System.Collections.ICollection Implements EldeLin.INSCollection.Keys
        Get

            Dim oRet As System.Collections.ICollection
            Dim sTrace As String = String.Empty

            Try

                oRet = moCollection.Keys

            Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return oRet
        End Get
    End Property
End Class
