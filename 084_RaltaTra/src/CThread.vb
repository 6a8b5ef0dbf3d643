Imports System.Threading

''' <summary>
''' A worker thread of the data engine: runs its procedure (with the state CThreadPool.AddThread hands it) on a thread of
''' its own, can be cancelled (the procedure polls Canceled/MustStop) or stopped, and keeps the exception it ended with.
''' </summary>
Public Class CThread
    Private ReadOnly msOwner As String
    Private ReadOnly msName As String
    Private ReadOnly moProc As ParameterizedThreadStart
    Private ReadOnly mbBackground As Boolean
    Private moThread As Thread
    Private mbCanceled As Boolean
    Private mbMustStop As Boolean
    Private moException As Exception

    Public Sub New(ByVal sOwner As String, ByVal sName As String, ByVal oProc As ParameterizedThreadStart, ByVal bBackground As Boolean)
        msOwner = sOwner
        msName = sName
        moProc = oProc
        mbBackground = bBackground
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Thread() As Thread
        Get
            Return moThread
        End Get
    End Property

    Public ReadOnly Property Canceled() As Boolean
        Get
            Return mbCanceled
        End Get
    End Property

    Public ReadOnly Property MustStop() As Boolean
        Get
            Return mbMustStop
        End Get
    End Property

    Public Property Exception() As Exception
        Get
            Return moException
        End Get
        Set(ByVal value As Exception)
            moException = value
        End Set
    End Property

    Friend Sub Start(ByVal oState As Object)
        moThread = New Thread(moProc)
        moThread.Name = msName
        moThread.IsBackground = mbBackground
        moThread.Start(oState)
    End Sub

    ''' <summary>Asks the procedure to end; it sees Canceled at its next check.</summary>
    Public Sub Cancel()
        mbCanceled = True
    End Sub

    ''' <summary>Ends the thread: asks it to stop, waits a moment for it, then aborts it.</summary>
    Public Sub StopThread()
        mbMustStop = True
        If moThread Is Nothing OrElse Not moThread.IsAlive OrElse moThread Is Thread.CurrentThread Then Exit Sub
        If Not moThread.Join(100) Then
            Try
                moThread.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>Lets the thread wait; a thread asked to stop ends here.</summary>
    Public Sub Sleep(ByVal nMilliseconds As Integer)
        Threading.Thread.Sleep(nMilliseconds)
        If mbMustStop AndAlso moThread Is Thread.CurrentThread Then Throw New CNSException(enuNSError.enuUserAbort)
    End Sub
End Class

''' <summary>The data engine's list of running worker threads.</summary>
Public Class CThreadPool
    Public Enum enuThreadError
        enuErrSuccess = 0
    End Enum

    Private Shared ReadOnly moThreads As New List(Of CThread)
    Private Shared mnStopTimeout As Integer
    Public Shared LastErrNumber As Integer

    Public Shared Sub Initialize(ByVal sName As String, ByVal nStopTimeout As Integer)
        mnStopTimeout = nStopTimeout
        LastErrNumber = enuThreadError.enuErrSuccess
    End Sub

    Public Shared Sub AddThread(ByVal oThread As CThread, Optional ByVal oState As Object = Nothing)
        SyncLock moThreads
            moThreads.Add(oThread)
        End SyncLock
        oThread.Start(oState)
    End Sub

    Public Shared Sub RemoveThread(ByVal oThread As CThread)
        SyncLock moThreads
            moThreads.Remove(oThread)
        End SyncLock
    End Sub

    ''' <summary>Stops every thread still in the list.</summary>
    Public Shared Sub Terminate()
        Dim aoThreads() As CThread
        SyncLock moThreads
            aoThreads = moThreads.ToArray()
            moThreads.Clear()
        End SyncLock
        For Each oThread As CThread In aoThreads
            oThread.StopThread()
        Next
    End Sub
End Class
