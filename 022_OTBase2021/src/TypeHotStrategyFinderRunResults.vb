' Holds the full output of one hot strategy finder run and serializes it all to one binary stream.
' That output is the date array, the back-test and forward-test date bounds, the bins with their
' maximum and minimum values, the per-strategy results and the plot flags. Each array is written
' as an Int32 count followed by its items, with Nothing written as count 0. The sections follow a
' fixed order that FromBinary mirrors step by step. Bins and results use their own ToBinary and
' FromBinary, so a change in either layout also shifts everything read after it.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices
<Guid("1C18C445-AA98-4E6F-9D65-F465F8464545")> _
Public Structure TypeHotStrategyFinderRunResults
  ' bin parameters
  Public adDate() As Date

  Public dBTStartDate As Date
  Public dBTEndDate As Date
  Public dFTStartDate As Date
  Public dFTEndDate As Date

  ' bin values
  Public atBins() As TypeHotStrategyFinderBin
  Public afBinMaxValues() As Single
  Public afBinMinValues() As Single

  ' DATA POINTS
  Public atResults() As TypeHotStrategyFinderResults
  ''' <summary>
  ''' MarshalAs applies only to interop marshaling. ToBinary and FromBinary store each flag as a
  ''' single Boolean through BinaryWriter and BinaryReader.
  ''' </summary>
  <MarshalAs(UnmanagedType.Bool)> Public abPlot() As Boolean

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim s As String = String.Empty
    Try
      Dim i As Integer

      ' bin parameters
      If Not adDate Is Nothing Then
        oBin.Write(adDate.Length)
        For i = 0 To adDate.Length - 1
          oBin.Write(adDate(i).ToOADate)
        Next
      Else
        oBin.Write(0)
      End If

      ' The four bounds sit between the date array and the bins as fixed doubles, with no count
      ' prefix.
      oBin.Write(dBTStartDate.ToOADate)
      oBin.Write(dBTEndDate.ToOADate)
      oBin.Write(dFTStartDate.ToOADate)
      oBin.Write(dFTEndDate.ToOADate)

      ' bin values
      If Not atBins Is Nothing Then
        oBin.Write(atBins.Length)
        For i = 0 To atBins.Length - 1
          atBins(i).ToBinary(oBin)
        Next
      Else
        oBin.Write(0)
      End If

      If Not afBinMaxValues Is Nothing Then
        oBin.Write(afBinMaxValues.Length)
        For i = 0 To afBinMaxValues.Length - 1
          oBin.Write(afBinMaxValues(i))
        Next
      Else
        oBin.Write(0)
      End If

      If Not afBinMinValues Is Nothing Then
        oBin.Write(afBinMinValues.Length)
        For i = 0 To afBinMinValues.Length - 1
          oBin.Write(afBinMinValues(i))
        Next
      Else
        oBin.Write(0)
      End If

      ' DATA POINTS
      If Not atResults Is Nothing Then
        oBin.Write(atResults.Length)
        For i = 0 To atResults.Length - 1
          atResults(i).ToBinary(oBin)
        Next
      Else
        oBin.Write(0)
      End If

      ' PLOTTED POINTS
      If Not abPlot Is Nothing Then
        oBin.Write(abPlot.Length)
        For i = 0 To abPlot.Length - 1
          oBin.Write(abPlot(i))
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
      Dim i As Integer

      ' bin parameters
      Dim nTotalDate As Integer
      nTotalDate = oBin.ReadInt32
      ' A count of 0 leaves the array untouched, so reading into a reused structure can keep an
      ' array from an earlier read.
      If nTotalDate > 0 Then
        ReDim adDate(nTotalDate - 1)
        For i = 0 To nTotalDate - 1
          adDate(i) = Date.FromOADate(oBin.ReadDouble)
        Next
      End If

      dBTStartDate = Date.FromOADate(oBin.ReadDouble)
      dBTEndDate = Date.FromOADate(oBin.ReadDouble)
      dFTStartDate = Date.FromOADate(oBin.ReadDouble)
      dFTEndDate = Date.FromOADate(oBin.ReadDouble)

      ' bin values
      Dim nTotalBins As Integer
      nTotalBins = oBin.ReadInt32
      If nTotalBins > 0 Then
        ReDim atBins(nTotalBins - 1)
        For i = 0 To nTotalBins - 1
          atBins(i).FromBinary(oBin)
        Next
      End If

      Dim nTotalBinMaxValues As Integer
      nTotalBinMaxValues = oBin.ReadInt32
      If nTotalBinMaxValues > 0 Then
        ReDim afBinMaxValues(nTotalBinMaxValues - 1)
        For i = 0 To nTotalBinMaxValues - 1
          afBinMaxValues(i) = oBin.ReadSingle
        Next
      End If

      ' The counter from the maximum values is reused here for the count of minimum values.
      ' ToBinary writes that count separately, and it can differ.
      nTotalBinMaxValues = oBin.ReadInt32
      If nTotalBinMaxValues > 0 Then
        ReDim afBinMinValues(nTotalBinMaxValues - 1)
        For i = 0 To nTotalBinMaxValues - 1
          afBinMinValues(i) = oBin.ReadSingle
        Next
      End If

      ' DATA POINTS
      Dim nTotalResults As Integer
      nTotalResults = oBin.ReadInt32
      If nTotalResults > 0 Then
        ReDim atResults(nTotalResults - 1)
        For i = 0 To nTotalResults - 1
          ' Each result reads its own nested statistics and arrays, so the stream position after
          ' this loop depends on their contents.
          atResults(i).FromBinary(oBin)
        Next
      End If

      ' PLOTTED POINTS
      Dim nTotalPlot As Integer
      nTotalPlot = oBin.ReadInt32
      If nTotalPlot > 0 Then
        ReDim abPlot(nTotalPlot - 1)
        For i = 0 To nTotalPlot - 1
          abPlot(i) = oBin.ReadBoolean
        Next
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

End Structure
