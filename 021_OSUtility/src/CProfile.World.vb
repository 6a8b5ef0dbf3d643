' Gives CProfile the IWorld members it does not serve, each of which throws
' NotImplementedException inside its own Try block. The Catch runs only when
' modOTError.FilterNativeException, given the exception pointers and the local sMsg, returns True.
' LogError then records the stack followed by sMsg, and the exception stops there. When the filter
' returns False, the exception reaches the caller instead. No member reads or changes shared
' state, so the calls need no particular order.
Imports EldeLin

''' <summary>
''' IWorld members the profile does not serve; like ChartGroup and GetMySymbols they raise
''' NotImplementedException, which the error filter logs.
''' </summary>
Partial Public Class CProfile

   ''' <summary>
   ''' When the filter handles the exception, the function falls off its end and returns Nothing.
   ''' </summary>
   Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
      ' Starts empty so the logged text after the native-exception header is defined even if the
      ' filter puts nothing into it.
      Dim sMsg As String = String.Empty
      Try
         ' Thrown at once, so nothing else in the Try ever runs; the result depends only on the
         ' filter and logging below.
         Throw New NotImplementedException("GetRTDataGroup not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         ' On entering Catch, Visual Basic sets Err from ex, so Err.Number and Err.Description
         ' describe this NotImplementedException. The logged text is the managed stack, a blank
         ' line, the header, then sMsg.
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   ''' <summary>
   ''' A handled exception leaves the result at False, so the group reads as absent rather than
   ''' unknown.
   ''' </summary>
   Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("GroupExists not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   ''' <summary>
   ''' A handled exception returns False for every periodicity and compression.
   ''' </summary>
   Public Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("PCAnalyzed not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   ''' <summary>
   ''' A handled exception returns 0, so a caller looping from 0 to NumPCS - 1 runs no iterations.
   ''' </summary>
   Public ReadOnly Property NumPCS() As Integer Implements IWorld.NumPCS
      Get
         Dim sMsg As String = String.Empty
         Try
            Throw New NotImplementedException("NumPCS not implemented in CProfile")
         Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
         End Try
      End Get
   End Property

   ''' <summary>
   ''' No ByRef output is assigned, so all four keep whatever values the caller passed in.
   ''' </summary>
   Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("PCByIndex not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

   ''' <summary>
   ''' Does nothing beyond the throw-and-filter path; no state is transformed.
   ''' </summary>
   Public Sub Transform() Implements IWorld.Transform
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("Transform not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

   ''' <summary>
   ''' bForced is never read; forced and unforced calls behave the same.
   ''' </summary>
   Public Sub UpdateWorld(ByVal bForced As Boolean) Implements IWorld.UpdateWorld
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("UpdateWorld not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

   ''' <summary>
   ''' Returns False when handled, and all six ByRef outputs, from sBaseSymbol to nSymbolType, keep
   ''' the caller's values.
   ''' </summary>
   Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("FindSymbolEx not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Function

   ''' <summary>
   ''' None of the seven arguments is read, so the click has no effect beyond the logged exception.
   ''' </summary>
   Public Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ClickVote
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("ClickVote not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

   ''' <summary>
   ''' Nothing is reset, so any statistics kept elsewhere for this periodicity and compression stay
   ''' as they were.
   ''' </summary>
   Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ResetDataLoadStatistics
      Dim sMsg As String = String.Empty
      Try
         Throw New NotImplementedException("ResetDataLoadStatistics not implemented in CProfile")
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
         EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
      End Try
   End Sub

End Class
