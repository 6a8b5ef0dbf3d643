' Defines the fixed-layout records and headers of binary price-history storage, together with the
' sort orders used to keep file lists, bars and rename records in order. Each record's FromBinary
' and ToBinary walk the same fields in the same order through a BinaryReader or BinaryWriter, so a
' stream must be read back in exactly the order it was written. The Size functions return the byte
' count of one record or header without needing an instance. Every method wraps its body in the
' same handler: when modOTError.FilterNativeException accepts an exception, it fills sSAVE_ERR
' with native details, the error is logged, and the method returns its default value (0, False or
' Nothing) instead of throwing.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports VB = Microsoft.VisualBasic

''' <summary>
''' One price bar: a date followed by a quote whose on-disk layout depends on the price type passed
''' to each call, so the same price type must be used for writing, reading and sizing.
''' </summary>
Public Structure TypeBar
  Implements IComparable
  '=============
  ' global members
  '=============

  Public dDate As Date               '8
  ''' <summary>
  ''' The comment gives a byte count, but the real width comes from TypeQuote.Size for the price
  ''' type in use.
  ''' </summary>
  Public tQuote As TypeQuote                   '15
  '==============================================

  Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader,
                        ByVal nPriceType As modPrilaVikStorage.enuPriceType)
    Dim sSAVE_ERR As String = String.Empty
    Try
      ' The date is stored as an OLE Automation double, so it takes 8 bytes and keeps the time of
      ' day as the fraction part.
      dDate = DateTime.FromOADate(oBin.ReadDouble)
      tQuote.FromBinary(oBin, nPriceType)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter,
                      ByVal nPriceType As modPrilaVikStorage.enuPriceType)
    Dim sSAVE_ERR As String = String.Empty
    Try
      ' Must stay in step with FromBinary: first the 8-byte date, then the quote.
      oBin.Write(dDate.ToOADate)
      tQuote.ToBinary(oBin, nPriceType)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Shared Function Size(ByVal nPriceType As modPrilaVikStorage.enuPriceType) As Integer
    Dim sSAVE_ERR As String = String.Empty
    Try
      ' A Double local is used only so that Len reports 8, the width of the date as written by
      ' ToOADate.
      Dim dDate As Double = 0.0
      ' For example, if TypeQuote.Size returned 32 for some price type, one bar would take 8 + 32
      ' = 40 bytes.
      Size = Len(dDate) + TypeQuote.Size(nPriceType)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

  Public Overrides Function ToString() As String
    Dim sSAVE_ERR As String = String.Empty
    Try
      ToString = String.Format("{0},{1}",
                               dDate,
                               tQuote.ToString)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

  Public Function IsEmpty(ByVal nPriceType As modPrilaVikStorage.enuPriceType) As Boolean
    Dim sSAVE_ERR As String = String.Empty
    Try
      ' Emptiness depends only on the quote for the given price type; the date is ignored.
      IsEmpty = tQuote.IsEmpty(nPriceType)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

  ''' <summary>
  ''' Typed comparison that orders bars by date first and uses the quote only to break ties between
  ''' bars with the same date.
  ''' </summary>
  Public Function CompareTo(ByVal tBar As TypeBar) As Integer
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim nReturn As Integer
      nReturn = modPrilaVikStorage.CompareDates(dDate, tBar.dDate)
      If nReturn <> 0 Then
        CompareTo = nReturn
        Exit Function
      End If

      CompareTo = tQuote.CompareTo(tBar.tQuote)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

  ''' <summary>
  ''' Compares only dates, so the quote is ignored here and two bars with the same date compare
  ''' equal. The argument may be another TypeBar or a boxed Date, which lets a bar be compared
  ''' directly against a plain date key. Any other type makes DirectCast fail.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim sSAVE_ERR As String = String.Empty
    Try
      If TypeOf obj Is TypeBar Then
        CompareTo = modPrilaVikStorage.CompareDates(dDate, DirectCast(obj, TypeBar).dDate)
        Exit Function
      End If
      CompareTo = modPrilaVikStorage.CompareDates(dDate, DirectCast(obj, Date))
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure

''' <summary>
''' Describes one data file; its sort order uses dFileDate alone.
''' </summary>
Public Structure TypeFileInfo
  Implements IComparable
  Public sFileName As String
  Public nFileSize As Long
  Public dFileDate As Date
  Public bArchive As Boolean
  Public dLastUpdated As Date
  Public bTimeStamps As Boolean
  ''' <summary>
  ''' Only carried with the file information; no member of this structure reads or compares it.
  ''' </summary>
  Public colData As SortedList

  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim tTemp As TypeFileInfo
      ' CType fails on anything that is not a TypeFileInfo, and that failure goes to the shared
      ' handler.
      tTemp = CType(obj, TypeFileInfo)

      ' Name, size and the other fields play no part, so two files with the same date compare
      ' equal.
      CompareTo = modPrilaVikStorage.CompareDates(dFileDate, tTemp.dFileDate)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure

''' <summary>
''' Header at the start of a history file, made of three Shorts followed by the symbol.
''' </summary>
Public Structure TypeHistHeader
  'on disk, but not in record, uses 26 bytes
  Public nSize As Short                                       '2
  Public nVersion As Short                                    '2
  Public nPriceType As modPrilaVikStorage.enuPriceType          '2
  Public tSymbol As TypeSymbol                                '~10
  '===================================================
  '~16
  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim sSAVE_ERR As String = String.Empty
    Try
      nSize = oBin.ReadInt16
      nVersion = oBin.ReadInt16
      nPriceType = oBin.ReadInt16
      tSymbol.FromBinary(oBin)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim sSAVE_ERR As String = String.Empty
    Try
      ' nSize is recomputed on every write, so the stored value always describes this header as
      ' written, whatever the field held before.
      nSize = Len(nSize) + Len(nVersion) + Len(nPriceType) + tSymbol.Size
      oBin.Write(nSize)
      oBin.Write(nVersion)
      oBin.Write(nPriceType)
      tSymbol.ToBinary(oBin)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

End Structure

''' <summary>
''' Header for a block of quotes; nNumQuotes tells a reader how many records follow.
''' </summary>
Public Structure TypeQuotesHeader
  Public nVersion As Short       '2
  Public nPriceType As modPrilaVikStorage.enuPriceType '2
  Public nNumQuotes As Integer   '4
  Public bTimeStamps As Boolean  '1
  'Total:  9 bytes

  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim sSAVE_ERR As String = String.Empty
    Try
      nVersion = oBin.ReadInt16
      nPriceType = oBin.ReadInt16()
      nNumQuotes = oBin.ReadInt32
      ' A nonzero byte becomes True. ToBinary writes CByte(True), which is 255 in Visual Basic,
      ' and this reads back as True.
      bTimeStamps = oBin.ReadByte
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  ''' <summary>
  ''' Same field order as FromBinary: version, price type, count, flag byte.
  ''' </summary>
  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim sSAVE_ERR As String = String.Empty
    Try
      oBin.Write(nVersion)
      oBin.Write(nPriceType)
      oBin.Write(nNumQuotes)
      oBin.Write(CByte(bTimeStamps))
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Shared Function Size() As Integer
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim nTemp As Short = 0
      Dim nInt As Integer = 0
      Dim bTemp As Byte = 0
      ' 2 * 2 (version and price type as Shorts) + 4 (count) + 1 (flag) = 9 bytes, matching the
      ' total noted on the fields.
      Size = 2 * Len(nTemp) + Len(nInt) + Len(bTemp)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure

''' <summary>
''' Same layout as TypeQuotesHeader, but the count is of correction records.
''' </summary>
Public Structure TypeCorrectionsHeader
  Public nVersion As Short      '2
  Public nPriceType As modPrilaVikStorage.enuPriceType '2
  Public nNumCorrections As Integer '4
  Public bTimeStamps As Boolean '1
  '9 bytes total

  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim sSAVE_ERR As String = String.Empty
    Try
      nVersion = oBin.ReadInt16
      nPriceType = oBin.ReadInt16()
      nNumCorrections = oBin.ReadInt32
      ' Any nonzero byte reads as True, matching the CByte(True) written by ToBinary.
      bTimeStamps = oBin.ReadByte
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim sSAVE_ERR As String = String.Empty
    Try
      oBin.Write(nVersion)
      oBin.Write(nPriceType)
      oBin.Write(nNumCorrections)
      oBin.Write(CByte(bTimeStamps))
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Shared Function Size() As Integer
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim nTemp As Short = 0
      Dim nInt As Integer = 0
      Dim bTemp As Byte = 0
      ' 2 * 2 + 4 + 1 = 9 bytes, just as for the quotes header.
      Size = 2 * Len(nTemp) + Len(nInt) + Len(bTemp)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure

''' <summary>
''' Header for a block of splits. It carries no price type, so it is two bytes shorter than the
''' quotes and corrections headers.
''' </summary>
Public Structure TypeSplitsHeader
  Public nVersion As Short   '2
  Public nNumSplits As Integer '4
  Public bTimeStamps As Boolean '1
  'Total: 7 bytes

  Public Sub FromBinary(ByVal oBin As BinaryReader)
    Dim sSAVE_ERR As String = String.Empty
    Try
      nVersion = oBin.ReadInt16
      nNumSplits = oBin.ReadInt32
      ' Any nonzero byte reads as True, matching the CByte(True) written by ToBinary.
      bTimeStamps = oBin.ReadByte
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Sub ToBinary(ByVal oBin As BinaryWriter)
    Dim sSAVE_ERR As String = String.Empty
    Try
      oBin.Write(nVersion)
      oBin.Write(nNumSplits)
      oBin.Write(CByte(bTimeStamps))
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Sub

  Public Shared Function Size() As Integer
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim nTemp As Short = 0
      Dim nInt As Integer = 0
      Dim bTemp As Byte = 0
      ' One Short, one Integer and one Byte: 2 + 4 + 1 = 7 bytes.
      Size = Len(nTemp) + Len(nInt) + Len(bTemp)
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure

''' <summary>
''' Records that a symbol was renamed as of a given date.
''' </summary>
Public Structure TypeRenameRec
  Implements IComparable
  Public tOldSym As TypeSymbol
  Public tNewSym As TypeSymbol
  Public dRenameDate As Date

  ''' <summary>
  ''' Orders by old symbol, then new symbol, then rename date. It returns 0 only when all three are
  ''' equal, so a list sorted this way groups every rename of one old symbol together, ordered by
  ''' date within the same new name.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim sSAVE_ERR As String = String.Empty
    Try
      Dim tTemp As TypeRenameRec
      Dim nReturn As Integer

      ' CType fails on anything that is not a TypeRenameRec, and that failure goes to the shared
      ' handler.
      tTemp = CType(obj, TypeRenameRec)

      nReturn = tOldSym.CompareTo(tTemp.tOldSym)
      If nReturn <> 0 Then
        CompareTo = nReturn
        Exit Function
      End If
      nReturn = tNewSym.CompareTo(tTemp.tNewSym)
      If nReturn <> 0 Then
        CompareTo = nReturn
        Exit Function
      End If
      nReturn = modPrilaVikStorage.CompareDates(dRenameDate, tTemp.dRenameDate)
      If nReturn <> 0 Then
        CompareTo = nReturn
        Exit Function
      End If

      ' Reached only when the symbols and the dates all match.
      CompareTo = 0
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSAVE_ERR)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSAVE_ERR, False)
    End Try
  End Function

End Structure
