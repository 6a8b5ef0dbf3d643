' Tracks which events have priority by keeping a lock-guarded map from each event number to the
' upper-cased source names that asked for priority on it. SetEventPriority adds a source to an
' event, and ResetEventPriority takes one away, dropping the event once no sources remain.
' GetEventPriority answers max for any event still in the map and none otherwise. Reset and
' RemoveEvent discard all events, or one, whatever sources still hold them. Every method locks the
' same dictionary, and exceptions accepted by FilterNativeException are passed to LogError with
' native details appended.
Imports System.Runtime.InteropServices
Imports System.Collections.Specialized
Imports EldeLin

<ComClass(CEventProcessingManager.ClassId, CEventProcessingManager.InterfaceId)>
Public Class CEventProcessingManager

    Public Const ClassId As String = "67765F25-D2DB-4103-A426-C873E15A096A"
    Public Const InterfaceId As String = "5456B47F-79BD-4b47-BCAC-1ACDF6EB67CA"

    ''' <summary>
    ''' Keys are event numbers. The dictionary is also the lock object shared by every method, so
    ''' all reads and writes of the map and its source lists are serialized.
    ''' </summary>
    Private ReadOnly moEventsPriority As New Generic.Dictionary(Of Integer, EventPriority)

    ''' <summary>
    ''' StringCollection allows duplicate strings, so SetEventPriority checks Contains before adding
    ''' to keep each source listed once.
    ''' </summary>
    Private Class EventPriority
        Public PrioritySources As New StringCollection
    End Class


    Public Sub Reset()

        ' Filled by FilterNativeException while the catch filter runs, so LogError can log native
        ' information next to the managed stack trace.
        Dim sNativeErrorInfo As String = String.Empty

        Try

            SyncLock moEventsPriority
                moEventsPriority.Clear()
            End SyncLock

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the event even if sources still hold priority on it; an unknown event number changes
    ''' nothing.
    ''' </summary>
    Public Sub RemoveEvent(ByVal nEvent As Integer)

        Dim sNativeErrorInfo As String = String.Empty

        Try

            SyncLock moEventsPriority
                If moEventsPriority.ContainsKey(nEvent) Then
                    moEventsPriority.Remove(nEvent)
                End If
            End SyncLock

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the source is newly added to the event and False when it is already
    ''' listed. For example, "app" then "APP" on event 5: the first call returns True with Count =
    ''' 1, the second returns False. After a logged exception the result is False.
    ''' </summary>
    Public Function SetEventPriority(ByVal sSource As String, ByVal nEvent As Integer) As Boolean

        Dim sNativeErrorInfo As String = String.Empty

        Try

            ' Upper-casing makes source matching case-insensitive; ResetEventPriority does the
            ' same so the names match. A Nothing source throws here, before the lock is taken.
            sSource = sSource.ToUpper

            SyncLock moEventsPriority
                Dim oEventPriority As EventPriority = Nothing

                If moEventsPriority.TryGetValue(nEvent, oEventPriority) = False Then
                    oEventPriority = New EventPriority
                    moEventsPriority.Add(nEvent, oEventPriority)
                Else
                    'CHECK IF PRIORITY IS ALREADY ADDED FOR THIS SOURCE...
                    If oEventPriority.PrioritySources.Contains(sSource) Then
                        Return False
                    End If
                End If
                oEventPriority.PrioritySources.Add(sSource)

                TraceVerbose("SetEventPriority from " & sSource & ": Count = " & CStr(oEventPriority.PrioritySources.Count))

                Return True
            End SyncLock

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when this call leaves the event with no sources and removes it. For
    ''' example, with sources A and B on event 7, resetting A returns False (one source left) and
    ''' then resetting B returns True. An unknown event also falls through to the default False.
    ''' </summary>
    Public Function ResetEventPriority(ByVal sSource As String, ByVal nEvent As Integer) As Boolean

        Dim sNativeErrorInfo As String = String.Empty

        Try

            sSource = sSource.ToUpper

            SyncLock moEventsPriority
                Dim oEventPriority As EventPriority = Nothing

                If moEventsPriority.TryGetValue(nEvent, oEventPriority) Then

                    If oEventPriority.PrioritySources.Contains(sSource) Then
                        oEventPriority.PrioritySources.Remove(sSource)
                    End If

                    If oEventPriority.PrioritySources.Count = 0 Then
                        moEventsPriority.Remove(nEvent)
                        TraceVerbose("ResetEventPriority from " & sSource & ": Event removed, Total Events=" & CStr(moEventsPriority.Count))
                        Return True
                    Else
                        TraceVerbose("ResetEventPriority from " & sSource & ": Event kept with priority, Sources Count = " & CStr(oEventPriority.PrioritySources.Count) & ", Total Events=" & CStr(moEventsPriority.Count))
                        Return False
                    End If
                Else
                    TraceVerbose("ResetEventPriority from " & sSource & ": Event not found !!!, Total Events=" & CStr(moEventsPriority.Count))
                End If

            End SyncLock

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Priority is all-or-nothing: any entry gives max whatever its number of sources, and a
    ''' missing entry gives none.
    ''' </summary>
    Public Function GetEventPriority(ByVal nEvent As Integer) As EldeLin.enuEventPriority

        Dim sNativeErrorInfo As String = String.Empty

        Try

            SyncLock moEventsPriority

                If moEventsPriority.ContainsKey(nEvent) = False Then
                    'DEFAULT PRIORITY FOR NOT ADDED EVENT...
                    Return EldeLin.enuEventPriority.enuPriorityNone
                End If

                Return EldeLin.enuEventPriority.enuPriorityMax
            End SyncLock

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function
End Class
