' Holds a named list of optimization parameters in parallel arrays. For each entry, abStringType
' decides whether its value lives in asValues or afValues. CopyFrom gives this structure its own
' copies of the source arrays, and ToBinary and FromBinary store only the first nNumParams entries
' as variable-length records.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("2F1DFB45-AAEF-4974-A2D9-3B2BD864A4C8")> _
Public Structure TypeSimulationParams

  Public nNumParams As Integer
  Public asNames() As String
  Public afValues() As Single
  Public asValues() As String
  Public abStringType() As Boolean


  ''' <summary>
  ''' A source array that is Nothing is skipped, so the matching array here keeps its old contents
  ''' while nNumParams is still overwritten.
  ''' </summary>
  Public Sub CopyFrom(tFromParams As TypeSimulationParams)
    Dim s As String = String.Empty
    Try

      If tFromParams.asNames IsNot Nothing Then
        ReDim asNames(tFromParams.asNames.Length - 1)
        ' Copying into a newly allocated array keeps later changes to either structure's arrays
        ' from reaching the other.
        Array.Copy(tFromParams.asNames, asNames, tFromParams.asNames.Length)
      End If

      If tFromParams.abStringType IsNot Nothing Then
        ReDim abStringType(tFromParams.abStringType.Length - 1)
        Array.Copy(tFromParams.abStringType, abStringType, tFromParams.abStringType.Length)
      End If

      If tFromParams.afValues IsNot Nothing Then
        ReDim afValues(tFromParams.afValues.Length - 1)
        Array.Copy(tFromParams.afValues, afValues, tFromParams.afValues.Length)
      End If

      If tFromParams.asValues IsNot Nothing Then
        ReDim asValues(tFromParams.asValues.Length - 1)
        Array.Copy(tFromParams.asValues, asValues, tFromParams.asValues.Length)
      End If

      nNumParams = tFromParams.nNumParams


    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub


  Public Sub ToBinary(ByVal oWriter As BinaryWriter)
    Dim s As String = String.Empty
    Try
      oWriter.Write(nNumParams)

      Dim i As Integer
      ' Each record is the name, the type flag, then either the string or the Single. For example,
      ' two entries with flags False and True give: count 2, name, False, Single, name, True,
      ' string. All four arrays must hold at least nNumParams items.
      For i = 0 To nNumParams - 1
        oWriter.Write(asNames(i))
        oWriter.Write(abStringType(i))
        If abStringType(i) Then
          oWriter.Write(asValues(i))
        Else
          oWriter.Write(afValues(i))
        End If
      Next
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub


  Public Sub FromBinary(ByVal oReader As BinaryReader)
    Dim s As String = String.Empty
    Try
      nNumParams = oReader.ReadInt32

      ReDim asNames(nNumParams - 1)
      ReDim abStringType(nNumParams - 1)
      ReDim afValues(nNumParams - 1)
      ReDim asValues(nNumParams - 1)

      Dim i As Integer
      For i = 0 To nNumParams - 1
        asNames(i) = oReader.ReadString
        abStringType(i) = oReader.ReadBoolean
        ' Only one value array is filled per entry; the other keeps its default, 0 in afValues or
        ' Nothing in asValues.
        If abStringType(i) Then
          asValues(i) = oReader.ReadString
        Else
          afValues(i) = oReader.ReadSingle
        End If
      Next
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
    End Try
  End Sub

End Structure
