' Holds vendor price corrections for each symbol and moves them to and from a binary stream.
' CSymbolQuote pairs a symbol with one quote and a posted time. TypeCorrection pairs a bar with
' its posted time and orders by bar date. CSymbolCorrection keeps one symbol's corrections in an
' array sorted by that order, so Add can binary-search for a bar to replace. ToBinary, FromBinary
' and Size share one layout: symbol string, then payload, then an optional OLE Automation double
' for the posted time, so reader and writer must pass the same price type and timestamp flag.
' Every method catches only exceptions the native filter accepts, logs them, then continues after
' its Try block.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports EldeLin

#Region "Vendor Corrections"
''' <summary>
''' One symbol's quote with the time it was posted. CompareTo orders and searches it by symbol.
''' </summary>
Public Class CSymbolQuote
  Implements IComparable
  '=========================
  Public tSymbol As TypeSymbol
  ''' <summary>
  ''' Posting time of the quote. It is written as an OLE Automation double only when timestamps are
  ''' enabled.
  ''' </summary>
  Public dDatePosted As DateTime
  Public tQuote As TypeQuote
  ''' <summary>
  ''' Prefix for trace and log source names, in the form module.method.
  ''' </summary>
  Private Const msModule As String = "CSymbolQuote"
  '=========================
  Public Function Clone() As CSymbolQuote
  '=========================
    Dim oResult As CSymbolQuote = Nothing
    Dim sNativeInfo As String = String.Empty
  
    Try

      ' Builds a new instance and assigns all three fields. If the filter catches an error,
      ' whatever oResult holds at that point, possibly Nothing, is still returned.
      oResult = New CSymbolQuote()
      With oResult
        .tSymbol = tSymbol
        .tQuote = tQuote
        .dDatePosted = dDatePosted
      End With
    
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try

    Return oResult
    
  End Function 'Clone

  '========================================
  Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)
  '========================================
    Const sSOURCE As String = "SetQuote"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Passes the five values straight to the quote; no range checks happen here.
      tQuote.SetQuote(fOpen, fHigh, fLow, fClose, fVolume)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '============================================================
  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                        ByVal bTimeStamps As Boolean)
  '============================================================
    Const sSOURCE As String = "FromBinary"
    Dim dTime As Double
    Dim sNativeInfo As String = String.Empty

    Try

      ' Fields are read in the order ToBinary writes them: symbol string, quote in the given price
      ' type, then the optional posted time. A mismatched price type or timestamp flag shifts
      ' every later read.
      tSymbol.sSymbol = modPrilaVikStorage.StringFromBinary(oBin)
      tQuote.FromBinary(oBin, nPriceType)
      If bTimeStamps Then
        dTime = oBin.ReadDouble()
        ' The value must lie strictly inside the OLE date range DateTime accepts, because
        ' FromOADate throws on values outside it. Such values are logged and replaced instead.
        If dTime > DateTime.MinValue.ToOADate And dTime < DateTime.MaxValue.ToOADate Then
          dDatePosted = DateTime.FromOADate(dTime)
        Else
          modOTError.TraceWarning(msModule & "." & sSOURCE, "Invalid OLE date value read: {0}.", dTime)
          ' Fallback posted time, given as a fixed tick count, so later code still sees a valid
          ' DateTime.
          dDatePosted = New System.DateTime(599266080000000000)
        End If
        
      End If
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '========================================
  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                      ByVal bTimeStamps As Boolean)
  '========================================
    Const sSOURCE As String = "ToBinary"
    Dim sNativeInfo As String = String.Empty

    Try

      modPrilaVikStorage.StringToBinary(tSymbol.sSymbol, oBin)
      tQuote.ToBinary(oBin, nPriceType)
      If bTimeStamps Then
        ' An out-of-range posted time is only logged. The value is still written, so the stream
        ' layout stays fixed.
        If dDatePosted <= DateTime.MinValue Or dDatePosted >= DateTime.MaxValue Then
          modPrilaVikStorage.LogMsg(msModule & "." & sSOURCE, "{0}: Invalid date written - {1}.", tSymbol.sSymbol, dDatePosted)
        End If
        ' Eight-byte double, read back by ReadDouble in FromBinary.
        oBin.Write(dDatePosted.ToOADate())
      End If
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '==========================================================================
  Public Function Size(ByVal bTimeStamps As Boolean, ByVal nPriceType As modPrilaVikStorage.enuPriceType) As Integer
  '==========================================================================
    Const sSOURCE As String = "Size"
    Dim nSize As Integer
    Dim sNativeInfo As String = String.Empty
    
    Try

      ' Byte count of what ToBinary writes: symbol size plus the quote size for this price type,
      ' plus 8 (Len of a Double) with timestamps. For example, a 10-byte symbol and a 20-byte
      ' quote give 38. The argument order is timestamps first, unlike TypeCorrection.Size.
      nSize = tSymbol.Size() + TypeQuote.Size(nPriceType)
      If bTimeStamps Then nSize += Len(0.0#)
      Return nSize
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function

  '=========================
  Public Overrides Function ToString() As String
  '=========================
    Const sSOURCE As String = "ToString"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Comma-joined symbol, posted time and quote text. The time uses the current culture's
      ' default DateTime format.
      Return String.Format("{0},{1},{2}", tSymbol.sSymbol, dDatePosted, tQuote.ToString())

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function
  
  '==============================================
  Public Sub CopyTo(ByVal oDst As CSymbolQuote)
  '==============================================
    Const sSOURCE As String = "CopyTo"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Copies only the posted time and the quote; oDst keeps its own symbol.
      oDst.dDatePosted = dDatePosted
      oDst.tQuote = tQuote

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  '=====================================
  Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
  '=====================================
    Const sSOURCE As String = "CompareTo"
    Dim sNativeInfo As String = String.Empty

    Try
      ' Accepts another CSymbolQuote, a bare TypeSymbol or a symbol String, so sorted collections
      ' can be searched by any of them. Any other type fails the DirectCast. Nothing reaches the
      ' String branch and compares greater.
      If TypeOf obj Is CSymbolQuote Then
        Return tSymbol.CompareTo(CType(obj, CSymbolQuote).tSymbol)
      ElseIf TypeOf obj Is TypeSymbol Then
        Return tSymbol.CompareTo(CType(obj, TypeSymbol))
      Else
        Return tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
      End If
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
  End Function

End Class 'CSymbolQuote

''' <summary>
''' One corrected bar plus the time the correction was posted. Ordering uses only the bar date, so
''' two corrections with the same bar date compare equal whatever their posted times or prices.
''' </summary>
Public Structure TypeCorrection
  Implements IComparable
  '=========================
  Public tBar As TypeBar
  Public dDatePosted As DateTime
  Private Const msModule As String = "TypeCorrection"
  '=========================

  '============================================================
  Public Sub FromBinary(ByVal oBin As BinaryReader, _
                        ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                        ByVal bTimeStamps As Boolean)
  '============================================================
    Const sSOURCE As String = "FromBinary"
    Dim dTime As Double
    Dim sNativeInfo As String = String.Empty

    Try

      ' Bar first, then the optional posted time. There is no symbol here, because the owning
      ' CSymbolCorrection writes it once for all its entries.
      tBar.FromBinary(oBin, nPriceType)
      If bTimeStamps Then
        dTime = oBin.ReadDouble()
        ' Same range check and fallback as in CSymbolQuote.FromBinary.
        If dTime > DateTime.MinValue.ToOADate And dTime < DateTime.MaxValue.ToOADate Then
          dDatePosted = DateTime.FromOADate(dTime)
        Else
          modOTError.TraceWarning(msModule & "." & sSOURCE, "Invalid OLE date value read: {0}.", dTime)
          dDatePosted = New System.DateTime(599266080000000000)
        End If
        
      End If
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '========================================
  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                      ByVal bTimeStamps As Boolean)
  '========================================
    Const sSOURCE As String = "ToBinary"
    Dim sNativeInfo As String = String.Empty

    Try

      ' No date check happens here; CSymbolCorrection.ToBinary logs bad posted times before it
      ' calls this.
      tBar.ToBinary(oBin, nPriceType)
      If bTimeStamps Then
        oBin.Write(dDatePosted.ToOADate())
      End If
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '==========================================================================
  Public Shared Function Size(ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                              ByVal bTimeStamps As Boolean) As Integer
  '==========================================================================
    Const sSOURCE As String = "Size"
    Dim nSize As Integer
    Dim sNativeInfo As String = String.Empty
    
    Try

      ' Shared, so CSymbolCorrection can size all its entries without an instance: bar size, plus
      ' 8 with timestamps. Price type comes first in the arguments.
      nSize = TypeBar.Size(nPriceType)
      If bTimeStamps Then nSize += Len(0.0#)
      Return nSize
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function

  '=====================================
  Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
  '=====================================
    Const sSOURCE As String = "CompareTo"
    Dim tCorrection As TypeCorrection
    Dim nResult As Integer
    Dim sNativeInfo As String = String.Empty

    Try
    
      ' Implicit conversion from Object. Nothing yields a default TypeCorrection, and an argument
      ' of another type makes this assignment fail.
      tCorrection = obj
      ' Order depends only on bar dates as compared by CompareDates. Array.BinarySearch and
      ' Array.Sort in CSymbolCorrection.Add rely on this ordering.
      nResult = modPrilaVikStorage.CompareDates(tBar.dDate, tCorrection.tBar.dDate)
      If nResult <> 0 Then Return nResult

      Return 0
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
  End Function


  '=========================
  Public Overrides Function ToString() As String
  '=========================
    Const sSOURCE As String = "ToString"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Posted time followed by the bar text.
      Return String.Format("{0},{1}", dDatePosted, tBar.ToString(0))

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function
  
End Structure 'TypeCorrection

''' <summary>
''' All corrections for one symbol, kept sorted by bar date. It has set-like Add and Remove and a
''' count-prefixed binary form.
''' </summary>
Public Class CSymbolCorrection
  Implements IComparable
  '============================
  Public tSymbol As TypeSymbol
  ''' <summary>
  ''' Number of entries in use. Add, Remove and FromBinary keep the array length equal to it, and
  ''' Remove sets the array to Nothing when the count reaches zero.
  ''' </summary>
  Public nNumCorrections As Integer
  ''' <summary>
  ''' Sorted by TypeCorrection.CompareTo, that is by bar date, after each append in Add.
  ''' </summary>
  Public atCorrections() As TypeCorrection
  Private Const msMODULE As String = "CSymbolCorrection"
  '============================

  '==========================================
  Public Overloads Function Add(ByVal tCorrection As TypeCorrection) As Boolean
  '==========================================
    Const msSOURCE As String = "Add"
    Dim nFound As Integer
    Dim sNativeInfo As String = String.Empty

    Try

      ' Binary search needs a sorted array, which the sort at the end of each append provides. A
      ' hit means an entry with the same bar date already exists.
      If Not atCorrections Is Nothing Then
        ' Are we replacing one?
        nFound = Array.BinarySearch(Of TypeCorrection)(atCorrections, tCorrection)
        If nFound >= 0 Then
          ' Same date and same quote means nothing changes, and False reports that. A different
          ' quote replaces the entry in place; the date, and so the order, stays the same, so no
          ' re-sort is needed.
          If atCorrections(nFound).tBar.tQuote.CompareTo(tCorrection.tBar.tQuote) = 0 Then
            ' No change...
            Return False
          Else
            atCorrections(nFound) = tCorrection
            Return True
          End If
        End If
      End If

      ' Adding one...
      ReDim Preserve atCorrections(nNumCorrections)
      ' ReDim Preserve to upper bound nNumCorrections grows the array by one slot. For example, 3
      ' entries become indices 0..3, the new entry goes at 3 and the count becomes 4.
      atCorrections(nNumCorrections) = tCorrection
      nNumCorrections += 1
      If nNumCorrections > 1 Then
        ' Re-sorting the used range moves the new entry to its date position so later binary
        ' searches work.
        Array.Sort(atCorrections, 0, nNumCorrections)
      End If

      ' True means the set changed.
      Return True

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try

  End Function 'Add

  '==========================================================
  Public Overloads Function Add(ByVal dDatePosted As DateTime, _
                                ByVal tBar As TypeBar) As Boolean
  '==========================================================
    Const sSOURCE As String = "Add"
    Dim tCorrection As TypeCorrection
    Dim sNativeInfo As String = String.Empty

    Try

      ' Wraps the posted time and bar and passes them to the single-correction Add.
      tCorrection.dDatePosted = dDatePosted
      tCorrection.tBar = tBar
      Return Add(tCorrection)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function 'Add

  '=======================================================================
  Public Overloads Function Add(ByVal atCorrections() As TypeCorrection, _
                                ByVal nNumCorrections As Integer) As Boolean
  '=======================================================================
    Const sSOURCE As String = "Add"
    Dim nIndex As Integer
    Dim bResult As Boolean
    Dim sNativeInfo As String = String.Empty

    Try
    
      For nIndex = 0 To nNumCorrections - 1
        ' Uses Or, not OrElse, so Add runs for every element even after a change was seen. The
        ' result is True if any element changed the set. Only the first nNumCorrections elements
        ' of the given array are used.
        bResult = bResult Or Add(atCorrections(nIndex))
      Next

      Return bResult

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try

  End Function 'Add

  '================================================
  Public Overloads Function Remove(ByVal tCorrection As TypeCorrection) As Boolean
  '================================================
    Const sSOURCE As String = "Remove"
    Dim nRemove As Integer = -1
    Dim nIndex As Integer
    Dim nTailLen As Integer
    Dim sNativeInfo As String = String.Empty

    Try
      ' Linear scan that matches only the calendar day of the bar date. Time of day, prices and
      ' posted time are ignored, and the first match is removed.
      If Not atCorrections Is Nothing Then
        ' Find it...
        For nIndex = 0 To nNumCorrections - 1
          If atCorrections(nIndex).tBar.dDate.Date = tCorrection.tBar.dDate.Date Then
            nRemove = nIndex
            Exit For
          End If
        Next
        If nRemove >= 0 Then
          ' Shifts the tail left over the removed slot. For example, with 4 entries and index 1
          ' removed, the tail length is 2 and entries 2..3 move to 1..2.
          nTailLen = nNumCorrections - 1 - nRemove
          Array.Copy(atCorrections, nRemove + 1, atCorrections, nRemove, nTailLen)
        
        Else
          ' Not found...
          Return False
        
        End If
      
      Else
        ' Nothing to remove...
        Return False

      End If
      
      ' Drops the now duplicated last slot. At zero the array becomes Nothing, which both Add and
      ' Remove check for.
      nNumCorrections -= 1
      If nNumCorrections > 0 Then
        ReDim Preserve atCorrections(nNumCorrections - 1)
      
      Else
        atCorrections = Nothing
      
      End If
      
      Return True
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
  
  End Function 'Remove
  
  '=============================================================================================================
  Public Overloads Function Remove(ByVal dDatePosted As DateTime, ByVal dQuoteDate As DateTime, ByVal fOpen As Single, _
                                   ByVal fHigh As Single, ByVal fLow As Single, _
                                   ByVal fClose As Single, ByVal fVolume As Single) As Boolean
  '=============================================================================================================
    Const sSOURCE As String = "Remove"
    Dim tCorrection As TypeCorrection
    Dim sNativeInfo As String = String.Empty

    Try

      ' Only tBar.dDate affects which entry the single-correction Remove matches; the other fields
      ' are filled but not compared.
      tCorrection.dDatePosted = dDatePosted
      tCorrection.tBar.dDate = dQuoteDate
      tCorrection.tBar.tQuote.fOpen = fOpen
      tCorrection.tBar.tQuote.fHigh = fHigh
      tCorrection.tBar.tQuote.fLow = fLow
      tCorrection.tBar.tQuote.fClose = fClose
      tCorrection.tBar.tQuote.fVolume = fVolume
      Return Remove(tCorrection)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
  
  End Function 'Remove

  '=======================================================================
  Public Overloads Function Remove(ByVal atCorrections() As TypeCorrection, _
                                ByVal nNumCorrections As Integer) As Boolean
  '=======================================================================
    Const sSOURCE As String = "Remove"
    Dim nIndex As Integer
    Dim bResult As Boolean
    Dim sNativeInfo As String = String.Empty

    Try

      ' Walks the input from last to first, and each item is matched on its own. Or keeps every
      ' call running, so the result is True if at least one entry was removed.
      For nIndex = nNumCorrections - 1 To 0 Step -1
        bResult = bResult Or Remove(atCorrections(nIndex))
      Next

      Return bResult

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try

  End Function 'Remove

  '=================================================================
  Public Sub FromBinary(ByVal oBin As BinaryReader, ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                        ByVal bTimeStamps As Boolean)
  '=================================================================
    Const sSOURCE As String = "FromBinary"
    Dim nIndex As Integer
    Dim sNativeInfo As String = String.Empty

    Try

      ' Layout: symbol string, Int16 count, then that many corrections. A count of 0 makes ReDim
      ' use upper bound -1, which gives an empty array rather than Nothing. Entries keep their
      ' stream order and are not re-sorted.
      tSymbol.sSymbol = modPrilaVikStorage.StringFromBinary(oBin)
      nNumCorrections = oBin.ReadInt16()
      ReDim atCorrections(nNumCorrections - 1)
      For nIndex = 0 To nNumCorrections - 1
        atCorrections(nIndex).FromBinary(oBin, nPriceType, bTimeStamps)
      Next
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '============================================================
  Public Sub ToBinary(ByVal oBin As BinaryWriter, ByVal nPriceType As modPrilaVikStorage.enuPriceType, _
                      ByVal bTimeStamps As Boolean)
  '============================================================
    Const sSOURCE As String = "ToBinary"
    Dim nIndex As Integer
    Dim sNativeInfo As String = String.Empty

    Try

      modPrilaVikStorage.StringToBinary(tSymbol.sSymbol, oBin)
      ' The count is written as a 16-bit value to match ReadInt16; more than 32767 entries would
      ' overflow CShort.
      oBin.Write(CShort(nNumCorrections))
      For nIndex = 0 To nNumCorrections - 1
        ' Bad posted times are logged with the symbol but still written.
        If bTimeStamps Then
          If atCorrections(nIndex).dDatePosted <= DateTime.MinValue OrElse _
             atCorrections(nIndex).dDatePosted >= DateTime.MaxValue Then
            modPrilaVikStorage.LogMsg(msMODULE & "." & sSOURCE, "{0}: Invalid date written - {1}.", tSymbol.sSymbol, atCorrections(nIndex).dDatePosted)
          End If
        End If
        atCorrections(nIndex).ToBinary(oBin, nPriceType, bTimeStamps)
      Next
            
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Sub

  '==========================================================================
  Public Function Size(ByVal bTimeStamps As Boolean, ByVal nPriceType As modPrilaVikStorage.enuPriceType) As Integer
  '==========================================================================
    Const sSOURCE As String = "Size"
    Dim sNativeInfo As String = String.Empty
    
    Try

      ' Symbol size, plus 2 bytes for the Int16 count, plus count times the per-correction size.
      ' For example, a 10-byte symbol and 3 corrections of 28 bytes each give 10 + 2 + 84 = 96.
      Return tSymbol.Size() + Len(CShort(0)) + (nNumCorrections * TypeCorrection.Size(nPriceType, bTimeStamps))
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function 'Size

  '=========================
  Public Overrides Function ToString() As String
  '=========================
    Const sSOURCE As String = "ToString"
    Dim sNativeInfo As String = String.Empty

    Try

      ' One line per correction, each prefixed with the symbol and joined by vbNewLine with no
      ' trailing newline. With no corrections the result is Nothing.
      Dim sResult As String = Nothing
      For nIndex As Integer = 0 To nNumCorrections - 1
        sResult += tSymbol.sSymbol & "," & atCorrections(nIndex).ToString()
        If nIndex < nNumCorrections - 1 Then
          sResult += vbNewLine
        End If
      Next
      Return sResult
      
    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    
  End Function
  
  '==================================================
  Public Sub CopyTo(ByVal oDst As CSymbolCorrection)
  '==================================================
    Const sSOURCE As String = "CopyTo"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Gives oDst a new array sized to the count and copies the entries into it, so the two
      ' objects do not share an array. With zero entries oDst gets an empty array. oDst's symbol
      ' is left unchanged.
      ReDim oDst.atCorrections(nNumCorrections - 1)
      If Not atCorrections Is Nothing Then atCorrections.CopyTo(oDst.atCorrections, 0)
      oDst.nNumCorrections = nNumCorrections

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  '=====================================
  Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
  '=====================================
    Const sSOURCE As String = "CompareTo"
    Dim sNativeInfo As String = String.Empty

    Try

      ' Accepts the same three kinds as CSymbolQuote.CompareTo, and Nothing again reaches the
      ' String branch and compares greater.
      If TypeOf obj Is CSymbolCorrection Then
        Return tSymbol.CompareTo(CType(obj, CSymbolCorrection).tSymbol)
      Else
        If TypeOf obj Is TypeSymbol Then
          Return tSymbol.CompareTo(CType(obj, TypeSymbol))
        Else
          Return tSymbol.sSymbol.CompareTo(DirectCast(obj, String))
        End If
      End If

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

End Class 'CSymbolCorrection
#End Region
