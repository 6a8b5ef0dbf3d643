' Holds the integer array anStack together with the nSize, nSP and nAllocation counters. Destroy
' replaces the array with an empty one rather than Nothing and zeroes all three counters.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Public Structure tHULL
  Public nSize As Integer
  Public nSP As Integer
  Public anStack() As Integer
  Public nAllocation As Integer

  Public Sub Destroy()
    Dim s As String = String.Empty
    Try
      ReDim anStack(-1)
      nSP = 0
      nSize = 0
      nAllocation = 0
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub
End Structure
