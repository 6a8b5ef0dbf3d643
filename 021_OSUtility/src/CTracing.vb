''' <summary>
''' Writes timestamped trace lines to a single log file, filtered by a named TraceSwitch level.
''' InitializeTracing must run first: it builds the switch, moves any previous file at the target
''' path into a Logs folder under UserAppPath with its last write time in the name, and attaches one
''' text file listener to a fresh TraceSource. The four Trace methods and the two query functions
''' read the shared switch and write through the source's first listener, flushing each line. Every
''' method catches only exceptions that EldeLin.modOTError.FilterNativeException accepts, and logs
''' them through LogError instead of rethrowing.
''' </summary>
Public Class CTracing
    
    'Constants for test and debug tracing
    Public Const LOCK_TIMEOUT = 10000

    ''' <summary>
    ''' Its level is read from configuration under the name given to InitializeTracing. It is
    ''' Nothing until that call, so the query and Trace methods fail into the exception filter if
    ''' they are called earlier.
    ''' </summary>
    Private gtsTracingSwitch As TraceSwitch
    ''' <summary>
    ''' Doubles as the initialized flag, and its single listener is the log file.
    ''' </summary>
    Private gtsTracingSource As TraceSource

    'To be called once
    Public Sub InitializeTracing(ByVal sName As String, ByVal sDescription As String, ByVal sFile As String)
        Dim sError As String = String.Empty

        Try
            'Reinitialization not allowed
            If Not (gtsTracingSource Is Nothing) Then
                Exit Sub
            End If
            gtsTracingSwitch = New TraceSwitch(sName, sDescription)

            'Move old log file to another directory
            'Each startup creates a new file. Must keep them for 
            'error trace purpose.
            If System.IO.File.Exists(sFile) Then

                ' The archived name is the old file's name without extension, then its last write
                ' time as _yyMMdd_HHmmss, then .txt, so app.log becomes app_ followed by those
                ' date and time digits and .txt.
                Dim newFile As String = UserAppPath + "\" + "Logs\" + _
                    System.IO.Path.GetFileNameWithoutExtension(sFile) + _
                    System.IO.File.GetLastWriteTime(sFile).ToString("_yyMMdd_HHmmss") + ".txt"

                'Use Move API first, if failed use the copy API.
                Try


                    ' If an archive of that same name already exists, nothing is moved and the old
                    ' file stays at sFile.
                    If Not System.IO.File.Exists(newFile) Then
                        System.IO.File.Move(sFile, newFile)
                    End If

                Catch
                    Try
                        ' Copy leaves the original in place, and if it also fails the error is
                        ' swallowed and startup continues.
                        System.IO.File.Copy(sFile, newFile)
                    Catch
                    End Try
                End Try

            End If

            'Create a file each startup
            'STARTUP file will contain only current app activity
            'Old ones are kept in \Logs folder
            gtsTracingSource = New TraceSource(sName)

            ' Clearing removes the default listener, so the file listener added next sits at index
            ' 0, which every Trace method writes to.
            gtsTracingSource.Listeners.Clear()

            'Add file listener.
            gtsTracingSource.Listeners.Add(New TextWriterTraceListener(sFile, sName))

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            ' Exceptions that the filter rejects are not caught here and propagate to the caller.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    'True is enabled
    Public Function TraceEnabled() As Boolean
        Dim blEnable As Boolean

        Dim sError As String = String.Empty
        Try
            ' Each TraceSwitch property is true when the level is at or above it, so this is true
            ' for any level except Off.
            blEnable = gtsTracingSwitch.TraceError OrElse gtsTracingSwitch.TraceWarning OrElse _
                        gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
        Return blEnable
    End Function


    'True is enabled
    Public Function TraceVerboseEnabled() As Boolean
        Dim blEnable As Boolean

        Dim sError As String = String.Empty
        Try
            blEnable = gtsTracingSwitch.TraceVerbose

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
        Return blEnable
    End Function

    ' Logging function
    Public Sub TraceError(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Dim sError As String = String.Empty
        Try
            ' Error lines are written at every level but Off, and the warning, info and verbose
            ' methods narrow this in turn.
            If (gtsTracingSwitch.TraceError OrElse gtsTracingSwitch.TraceWarning _
                OrElse gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose) Then
                ' String.Format throws FormatException when sFormat refers to more arguments than
                ' aoArg holds, and that goes to the catch filter like any other error.
                gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString & ": " & String.Format(sFormat, aoArg))
                ' We keep flushing after every write.
                gtsTracingSource.Listeners(0).Flush()
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try


    End Sub

    ' Logging function
    Public Sub TraceWarning(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Dim sError As String = String.Empty
        Try
            If (gtsTracingSwitch.TraceWarning _
                OrElse gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose) Then
                gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString & ": " & String.Format(sFormat, aoArg))
                ' We keep flushing after every write.
                gtsTracingSource.Listeners(0).Flush()
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Sub


    ' Logging function
    Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Dim sError As String = String.Empty
        Try
            If (gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose) Then
                gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString & ": " & String.Format(sFormat, aoArg))
                ' We keep flushing after every write.
                gtsTracingSource.Listeners(0).Flush()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Sub

    ' Logging function
    Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Dim sError As String = String.Empty
        Try
            ' Only the Verbose level writes these lines.
            If (gtsTracingSwitch.TraceVerbose) Then
                gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString & ": " & String.Format(sFormat, aoArg))
                ' We keep flushing after every write.
                gtsTracingSource.Listeners(0).Flush()
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Sub

    
End Class
