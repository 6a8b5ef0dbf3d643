' Holds an array of tTrendLine items with the nMax and nIdx counters. Destroy zeroes both counters
' and replaces the array with an empty one rather than Nothing.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Public Structure tTEMPLINEARRAY
  Public nMax As Integer
  Public nIdx As Integer
  Public atStack() As tTrendLine

  Public Sub Destroy()
    Dim s As String = String.Empty
    Try
      nMax = 0
      nIdx = 0
      ReDim atStack(-1)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub
End Structure
