' Holds the begin and end dates of one bin and stores them in a binary stream as two OLE
' Automation date doubles, begin first. FromBinary must read them in the same order. Only
' exceptions accepted by FilterNativeException are caught and logged; others propagate to the
' caller.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices
<Guid("7682E9B9-5686-4138-8C98-FB34FA1577E9")> _
Public Structure TypeHotStrategyFinderBin
  Public dDateBegin As Date
  Public dDateEnd As Date

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim s As String = String.Empty
    Try
      oBin.Write(dDateBegin.ToOADate)
      oBin.Write(dDateEnd.ToOADate)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim s As String = String.Empty
    Try
      dDateBegin = Date.FromOADate(oBin.ReadDouble)
      dDateEnd = Date.FromOADate(oBin.ReadDouble)
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

End Structure
