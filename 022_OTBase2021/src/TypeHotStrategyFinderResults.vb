' Holds one strategy's name, rank, cumulative statistics and per-bin statistics and values, and
' serializes them to a binary stream. The layout is the name, the rank, the cumulative stats, then
' each array as an Int32 count followed by its items. FromBinary reads the same sequence and hands
' the statistics to TypeHotStrategyFinderStats.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices
<Guid("0686389E-7A7C-421D-A5C6-9F1F44469FA9")> _
Public Structure TypeHotStrategyFinderResults
  Public sStrategy As String
  Public nRank As Integer
  Public tCumulativeStats As TypeHotStrategyFinderStats
  Public atBinStats() As TypeHotStrategyFinderStats
  Public afBinStatValues() As Single

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim s As String = String.Empty
    Try
      oBin.Write(sStrategy)
      oBin.Write(nRank)
      tCumulativeStats.ToBinary(oBin)

      Dim i As Integer
      ' A Nothing array is written as count 0, so FromBinary cannot tell it apart from an empty
      ' array.
      If Not atBinStats Is Nothing Then
        oBin.Write(atBinStats.Length)
        For i = 0 To atBinStats.Length - 1
          atBinStats(i).ToBinary(oBin)
        Next
      Else
        oBin.Write(0)
      End If

      If Not afBinStatValues Is Nothing Then
        oBin.Write(afBinStatValues.Length)
        For i = 0 To afBinStatValues.Length - 1
          oBin.Write(afBinStatValues(i))
        Next
      Else
        oBin.Write(0)
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim s As String = String.Empty
    Try
      sStrategy = oBin.ReadString
      nRank = oBin.ReadInt32
      tCumulativeStats.FromBinary(oBin)

      Dim i As Integer
      Dim nTotalBinStats As Integer
      nTotalBinStats = oBin.ReadInt32
      ' When the count is 0 the array is not reassigned. It keeps its prior value, which is
      ' Nothing on a new structure, rather than becoming empty.
      If nTotalBinStats > 0 Then
        ReDim atBinStats(nTotalBinStats - 1)
        For i = 0 To nTotalBinStats - 1
          atBinStats(i).FromBinary(oBin)
        Next
      End If

      Dim nTotalBinStatValues As Integer
      nTotalBinStatValues = oBin.ReadInt32
      If nTotalBinStatValues > 0 Then
        ReDim afBinStatValues(nTotalBinStatValues - 1)
        For i = 0 To nTotalBinStatValues - 1
          afBinStatValues(i) = oBin.ReadSingle
        Next
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

End Structure
