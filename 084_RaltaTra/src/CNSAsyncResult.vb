' Implements IAsyncResult for work that runs on another thread. The worker stores any failure in
' Exception, calls SignalCompletion to set the flag and the manual-reset event, and then calls
' InvokeCallback. The consumer waits on AsyncWaitHandle and calls CheckForError to rethrow the
' failure on its own thread. An internal lock guards the flag, the event and the stored exception.
Option Strict On
Option Explicit On

Imports OSUtility
Imports System
Imports System.Threading

Public Class CNSAsyncResult
    Implements IAsyncResult

    Private moState As Object
    Private moCallback As AsyncCallback

    Private mbCompleted As Boolean
    Private mbCompletedSynchronous As Boolean

    ''' <summary>
    ''' Manual-reset, so once set it stays signalled and any later wait returns at once.
    ''' </summary>
    Private moWaitHandle As ManualResetEvent
    Private moException As Exception
    Private moSyncLock As CNSLock

    Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
        MyBase.New()

        moCallback = oCallback
        moState = oState

        moSyncLock = New CNSLock("", "NSAsyncResult", 10000)

        moSyncLock.AcquireWriterLock()
        Try
            moWaitHandle = New ManualResetEvent(False)
            mbCompleted = False
        Finally
            moSyncLock.ReleaseWriterLock()
        End Try
    End Sub

    Public ReadOnly Property AsyncState() As Object Implements IAsyncResult.AsyncState
        Get
            Return moState
        End Get
    End Property

    Public ReadOnly Property AsyncWaitHandle() As System.Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
        Get
            moSyncLock.AcquireReaderLock()
            AsyncWaitHandle = moWaitHandle
            moSyncLock.ReleaseReaderLock()
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements IAsyncResult.IsCompleted
        Get
            moSyncLock.AcquireReaderLock()
            IsCompleted = mbCompleted
            moSyncLock.ReleaseReaderLock()
        End Get
    End Property

    ''' <summary>
    ''' Set only by SignalCompletionSynchronous and read without taking the lock.
    ''' </summary>
    Public ReadOnly Property CompletedSynchronously() As Boolean Implements IAsyncResult.CompletedSynchronously
        Get
            CompletedSynchronously = mbCompletedSynchronous
        End Get
    End Property

    Public Sub SignalCompletion()
        moSyncLock.AcquireWriterLock()

        mbCompleted = True
        moWaitHandle.Set()

        moSyncLock.ReleaseWriterLock()
    End Sub

    Public Sub SignalCompletionSynchronous()
        mbCompletedSynchronous = True
        SignalCompletion()
    End Sub

    ''' <summary>
    ''' Both accessors take the writer lock.
    ''' </summary>
    Public Property [Exception]() As Exception
        Get
            moSyncLock.AcquireWriterLock()
            [Exception] = moException
            moSyncLock.ReleaseWriterLock()
        End Get
        Set(ByVal value As Exception)
            moSyncLock.AcquireWriterLock()
            moException = value
            moSyncLock.ReleaseWriterLock()
        End Set
    End Property

    ''' <summary>
    ''' Throws the stored exception object itself rather than a wrapper, so callers see the worker's
    ''' original type and message.
    ''' </summary>
    Public Sub CheckForError()
        moSyncLock.AcquireReaderLock()
        Try
            If moException IsNot Nothing Then Throw moException
        Finally
            moSyncLock.ReleaseReaderLock()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the callback on the calling thread with this object as its argument; does nothing when
    ''' no callback was given.
    ''' </summary>
    Public Sub InvokeCallback()
        If moCallback IsNot Nothing Then moCallback(Me)
    End Sub
End Class
