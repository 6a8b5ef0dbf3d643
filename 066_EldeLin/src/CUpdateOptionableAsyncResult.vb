' Implements IAsyncResult for a request about one symbol (symbol, country, exchange, symbol type),
' carrying the caller's state object and a completion callback. Whoever does the work stores any
' failure in Exception, calls SignalCompletion or SignalCompletionSynchronous to mark the request
' done and release waiters, and can then run InvokeCallback. The caller waits on AsyncWaitHandle
' or polls IsCompleted, then calls CheckForError to rethrow a stored failure. Setting Exception
' before signalling lets a waiter that has just been released find the failure. One
' ReaderWriterLockSlim guards the completion flag, the wait handle and the exception.
Option Strict On
Option Explicit On

Public Class CUpdateOptionableAsyncResult
    Implements IAsyncResult
    ''' <summary>
    ''' Created with NoRecursion, so no member may call another locking member while it holds the
    ''' lock. SignalCompletionSynchronous sets its flag outside the lock before calling
    ''' SignalCompletion for this reason.
    ''' </summary>
    Private moSyncLock As System.Threading.ReaderWriterLockSlim
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private moState As Object
    ''' <summary>
    ''' Invoked with this object as its argument, so the callback can read AsyncState and call
    ''' CheckForError.
    ''' </summary>
    Private moCallback As IOptionsTelvoDexager.UpdateOptionableAsyncCallback
    Private mbCompleted As Boolean
    ''' <summary>
    ''' Read and written without the lock. It is set only by SignalCompletionSynchronous, and only
    ''' before completion is signalled.
    ''' </summary>
    Private mbCompletedSynchronous As Boolean
    ''' <summary>
    ''' ManualResetEvent: once Set it stays signalled, so every wait on AsyncWaitHandle
    ''' returns after completion.
    ''' </summary>
    Private moWaitHandle As Threading.ManualResetEvent
    Private moException As Exception

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, ByVal oState As Object, ByVal oCallback As IOptionsTelvoDexager.UpdateOptionableAsyncCallback)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        moCallback = oCallback
        moState = oState
        moSyncLock = New System.Threading.ReaderWriterLockSlim(Threading.LockRecursionPolicy.NoRecursion)
        moWaitHandle = New System.Threading.ManualResetEvent(False)
        mbCompleted = False
    End Sub

    Public ReadOnly Property AsyncState() As Object Implements IAsyncResult.AsyncState
        Get
            Return moState
        End Get
    End Property
    Public ReadOnly Property AsyncWaitHandle() As Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
        Get
            Dim oTemp As Threading.WaitHandle
            moSyncLock.EnterReadLock()
            oTemp = moWaitHandle
            moSyncLock.ExitReadLock()
            Return oTemp
        End Get
    End Property
    Public ReadOnly Property IsCompleted() As Boolean Implements IAsyncResult.IsCompleted
        Get
            Dim bTemp As Boolean
            moSyncLock.EnterReadLock()
            bTemp = mbCompleted
            moSyncLock.ExitReadLock()
            Return bTemp
        End Get
    End Property
    Public ReadOnly Property CompletedSynchronously() As Boolean Implements IAsyncResult.CompletedSynchronously
        Get
            Return mbCompletedSynchronous
        End Get
    End Property
    Public Sub SignalCompletion()
        ' The flag and the event change under one write lock, so a caller that reads IsCompleted
        ' as True will also find the handle already signalled.
        moSyncLock.EnterWriteLock()
        mbCompleted = True
        moWaitHandle.Set()
        moSyncLock.ExitWriteLock()
    End Sub
    ''' <summary>
    ''' Sets the synchronous completion flag to true before calling SignalCompletion() 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SignalCompletionSynchronous()
        mbCompletedSynchronous = True
        SignalCompletion()
    End Sub
    Public Property Exception As Exception
        Get
            Dim oTemp As Exception
            ' The getter takes the write lock even though it only reads, so reads and writes of
            ' the exception are both exclusive.
            moSyncLock.EnterWriteLock()
            oTemp = moException
            moSyncLock.ExitWriteLock()
            Return oTemp
        End Get
        Set(value As Exception)
            moSyncLock.EnterWriteLock()
            moException = value
            moSyncLock.ExitWriteLock()
        End Set
    End Property
    Public Sub CheckForError()
        ' The Finally block releases the read lock even when the Throw leaves the method.
        moSyncLock.EnterReadLock()
        Try
            If moException IsNot Nothing Then
                Throw moException
            End If
        Finally
            moSyncLock.ExitReadLock()
        End Try
    End Sub
    Public Sub InvokeCallback()
        ' Runs on the calling thread with no lock held, so the callback may use any locking
        ' member.
        If moCallback IsNot Nothing Then
            moCallback.Invoke(Me)
        End If
    End Sub
End Class
