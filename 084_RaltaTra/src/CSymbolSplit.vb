Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Represents a split/dividend in RaltaTra, indexed by ex-date.
''' </summary>
''' <remarks></remarks>
Public Structure TypeSplit
    Implements IComparable

    ''' <summary>
    ''' Primary sort key; CompareTo breaks ties with dDatePosted.
    ''' </summary>
    Public dDate As Date ' Key value.
    Public fRatio As Single
    Public dDatePosted As Date

    Public Sub SetSplit(ByVal dDate As Date, ByVal fRatio As Single)
        Const sFUNCTION_NAME As String = "CSymbolSplit.SetSplit"

        Dim sExceptionInfo As String = String.Empty

        Try
            With Me
                ' dDatePosted is left unchanged.
                .dDate = dDate
                .fRatio = fRatio

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Initializes an instance of TypeSplit from a specified binary reader.
    ''' </summary>
    ''' <param name="oBin">Binary reader to initialize this instance from.</param>
    ''' <remarks></remarks>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal bTimeStamps As Boolean)
        Const sFUNCTION_NAME As String = "CSymbolSplit.FromBinary"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim dOADate As Double

            ' Date (Ex-date for dividends)...
            dOADate = oBin.ReadDouble()

            dDate = Date.FromOADate(dOADate)

            fRatio = oBin.ReadSingle()

            ' Without time stamps no posted date is read, and dDatePosted keeps whatever value it
            ' had before the call.
            If bTimeStamps Then
                dOADate = oBin.ReadDouble()
                ' Values outside the Date range are not passed to FromOADate. The record gets
                ' 1900-01-01 and a warning instead, and reading continues with the next record.
                If dOADate > Date.MinValue.ToOADate And dOADate < Date.MaxValue.ToOADate Then
                    dDatePosted = Date.FromOADate(dOADate)
                Else
                    TraceWarning(sFUNCTION_NAME, "Invalid OLE date value read: {0}.", dOADate)
                    dDatePosted = New Date(1900, 1, 1)
                End If

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Writes this instance of TypeSplit to a specified binary writer.
    ''' </summary>
    ''' <param name="oBin">Binary writer to target for serialization.</param>
    ''' <remarks></remarks>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal bTimeStamps As Boolean)
        Const sFUNCTION_NAME As String = "TypeSplit.ToBinary"

        Dim sExceptionInfo As String = String.Empty

        Try
            ' Field order must match FromBinary: ex-date as an OLE date, then the ratio, then the
            ' optional posted date.
            oBin.Write(dDate.ToOADate)
            oBin.Write(fRatio)

            If bTimeStamps Then
                ' An out-of-range posted date is only logged; it is still written, so the record
                ' keeps its fixed size.
                If dDatePosted <= Date.MinValue Or dDatePosted >= Date.MaxValue Then
                    LogMsg(sFUNCTION_NAME, "Invalid date written: {0}.", dDatePosted)
                End If

                oBin.Write(dDatePosted.ToOADate)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the size of this structure in terms of the number of bytes it constitutes
    ''' in serialized form.
    ''' </summary>
    ''' <param name="bTimeStamps">True if time stamps are to be included, False otherwise.</param>
    ''' <remarks></remarks>
    Public Shared Function Size(ByVal bTimeStamps As Boolean) As Integer
        Const sFUNCTION_NAME As String = "CSymbolSplit.Size"

        Dim sExceptionInfo As String = String.Empty

        Try
            If bTimeStamps Then
                ' Len gives 8 for Date, 4 for Single and 8 for Double, so a record takes 20 bytes
                ' with time stamps and 12 without.
                Return Len(New Date) + Len(CSng(0)) + Len(CDbl(0))
            Else
                Return Len(New Date) + Len(CSng(0))
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Provides the necessary implementation for sorting an array of TypeSplit
    ''' on array.Sort().
    ''' </summary>
    ''' <param name="obj">TypeSplit object to be compared.</param>
    ''' <returns>-1 if Me.dDate less than TypeSplit.dDate; 1 if Me.dDate greater than TypeSplit.dDate;
    ''' 0 otherwise (equal).</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Const sFUNCTION_NAME As String = "CSymbolSplit.CompareTo"

        Dim sExceptionInfo As String = String.Empty

        Try
            If TypeOf obj Is TypeSplit Then
                Dim nCompare As Integer = CompareDates(dDate, CType(obj, TypeSplit).dDate)

                If nCompare = 0 Then
                    ' Ties on ex-date fall back to the posting date. BinarySearch in Add and
                    ' Remove therefore finds a record only when both dates match exactly, time of
                    ' day included. Contains and TryGetSplit match on the calendar day alone.
                    nCompare = CompareDates(dDatePosted, CType(obj, TypeSplit).dDatePosted)

                End If

                Return nCompare

            Else
                ' Any other argument is treated as a Date, so a record can also be compared
                ' against a bare ex-date. An argument of another type fails the cast inside the
                ' Try.
                Return CompareDates(dDate, DirectCast(obj, Date))

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            ' If the filter catches here, the function falls off the end and returns 0, which Sort
            ' and BinarySearch read as equal.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Prepares a string representation of the split suitable for logging, etc.
    ''' </summary>
    ''' <returns>String containing string representation of the split.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Const sFUNCTION_NAME As String = "CSymbolSplit.ToString"

        Dim sExceptionInfo As String = String.Empty

        Try
            ' Posting date comes first, then the ex-date as a short date, then the ratio, comma
            ' separated.
            Return _
                String.Format("{0},{1},{2}", dDatePosted, dDate.ToShortDateString(), fRatio)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

End Structure

''' <summary>
''' Represents a collection of splits for the indicated symbol.
''' </summary>
''' <remarks></remarks>
Public Class CSymbolSplit
    Implements IComparable

    Public tSymbol As TypeSymbol   ' Symbol associated with this instance
    Public nNumSplits As Integer    ' Number of splits
    Public atSplits() As TypeSplit ' Splits

    Public Sub New()
        Const sFUNCTION_NAME As String = "CSymbolSplit.New"

        Dim sExceptionInfo As String = String.Empty

    End Sub

    ''' <summary>
    ''' Determines whether a split that conforms to the specified arguments is contained in this 
    ''' instance of CSymbolSplit. Conformance is defined as equality between the symbols, days of
    ''' the respective split dates, and the split ratio (to 3 decimal places).
    ''' </summary>
    ''' <param name="dDate">Date of the split</param>
    ''' <param name="fRatio">Ratio of the split</param>
    ''' <returns>True if the split exists in this instance of CSymbolSplit, False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal dDate As Date, ByVal fRatio As Single) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Contains"

        Dim sExceptionInfo As String = String.Empty

        Try
            For i As Integer = 0 To If(atSplits Is Nothing, -1, atSplits.Length - 1)
                With atSplits(i)
                    ' Requires the same calendar day and ratios equal after rounding to 3
                    ' decimals. 1.5 and 1.5004 match, while 1.5 and 1.5006 do not. Math.Round
                    ' rounds midpoints to even by default. The posting date is ignored.
                    If .dDate.Date = dDate.Date AndAlso Math.Round(CDbl(.fRatio), 3) = Math.Round(CDbl(fRatio), 3) Then
                        Return True
                    End If
                End With
            Next

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    Public Function Contains(ByVal dDate As Date) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Contains"

        Dim sExceptionInfo As String = String.Empty

        Try
            For i As Integer = 0 To If(atSplits Is Nothing, -1, atSplits.Length - 1)
                With atSplits(i)
                    If .dDate.Date = dDate.Date Then
                        Return True
                    End If
                End With
            Next

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    Public Function TryGetSplit(ByVal dDate As Date, ByRef tSplit As TypeSplit) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.TryGetSplit"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim bFound As Boolean = False

            For Each tSplitInc As TypeSplit In If(atSplits, New TypeSplit() {})
                With tSplitInc
                    ' Matches on calendar day only. A second record on the same day throws,
                    ' reporting both ratios. If none matches, tSplit is left as passed in.
                    If .dDate.Date = dDate.Date Then
                        If bFound Then
                            ' Thrown inside the Try. Whether it propagates, or is logged and False
                            ' returned, depends on FilterNativeException.
                            Throw New Exception(String.Format("{0} : Duplicate split/dividend on {1}, CurRatio={2}, PrevRatio={3}", _
                                                              tSymbol.sSymbol, dDate.ToShortDateString, .fRatio, tSplit.fRatio))

                        Else
                            bFound = True
                            tSplit = tSplitInc ' Found the ratio for the specified date.

                        End If

                    End If

                End With
            Next

            Return bFound

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Adds the specified split to this instance of CSymbolSplit. 
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="tSplit">Split to be added to this instance.</param>
    ''' <returns>True if the split is added successfully, False if the split is already present.</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal tSplit As TypeSplit) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Add"

        Dim sExceptionInfo As String = String.Empty

        Try
            ' Check whether this split is already here...
            If Not atSplits Is Nothing Then
                ' BinarySearch needs atSplits sorted and its length equal to nNumSplits. Add and
                ' Remove keep both true by re-sorting and resizing on every change.
                Dim nIndex As Integer = Array.BinarySearch(atSplits, tSplit)

                ' A record counts as a duplicate only if ex-date, posting date and ratio all
                ' match. The same dates with a different ratio are added as a second record.
                If nIndex >= 0 AndAlso atSplits(nIndex).fRatio = tSplit.fRatio Then
                    Return False
                End If

            End If

            ' Grows the array by exactly one slot. With 3 splits the upper bound becomes 3, giving
            ' 4 slots; the new record goes to index 3 and the count becomes 4.
            ReDim Preserve atSplits(nNumSplits)
            atSplits(nNumSplits) = tSplit
            nNumSplits += 1

            ' Re-sort...
            If nNumSplits > 1 Then
                ' Re-sorting after each insert keeps the date order that BinarySearch and the file
                ' layout depend on.
                Array.Sort(atSplits, 0, nNumSplits)
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Adds the specified split to this instance of CSymbolSplit. 
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="dDate">Split date to add</param>
    ''' <param name="fRatio">Ratio for the added split</param>
    ''' <returns>True if the split is added successfully, False if the split is already present or an error occurs.</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal dDatePosted As Date, ByVal dDate As Date, ByVal fRatio As Single) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Add"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim tSplit As TypeSplit

            tSplit.dDatePosted = dDatePosted
            tSplit.dDate = dDate
            tSplit.fRatio = fRatio

            Return Add(tSplit)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Adds the specified splits to this instance of CSymbolSplit.
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="atSplits">Splits to be added</param>
    ''' <param name="nNumSplits">Number of splits to be added</param>
    ''' <returns>True if at least one split is added successfully, False if the split is already present.</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal atSplits() As TypeSplit, ByVal nNumSplits As Integer) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Add"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim nSplit As Integer
            Dim bRet As Boolean

            For nSplit = 0 To nNumSplits - 1
                ' Or rather than OrElse, so every element is attempted even after one has been
                ' added. The result is True if any was added.
                bRet = (bRet Or Add(atSplits(nSplit)))
            Next

            Return bRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Removes the specified split from this instance of CSymbolSplit.
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="tSplit">Split to be removed from this instance.</param>
    ''' <returns>True if the split is removed successfully, False if the split is not present 
    ''' or if such a removal would result in an empty structure.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal tSplit As TypeSplit) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Remove"

        Dim sExceptionInfo As String = String.Empty

        Try
            ' Check whether this split is present...
            If Not atSplits Is Nothing Then
                Dim nIndex As Integer = Array.BinarySearch(atSplits, tSplit)
                ' Number of records after the match that shift down one slot. With 5 splits and a
                ' match at index 1 this is 3, moving indexes 2 to 4 into 1 to 3. It is only used
                ' when nIndex is not negative.
                Dim nCopyLen As Integer = nNumSplits - 1 - nIndex

                If nIndex >= 0 Then
                    If atSplits(nIndex).fRatio = tSplit.fRatio Then
                        Array.Copy(atSplits, nIndex + 1, atSplits, nIndex, nCopyLen)

                    Else
                        Return False ' Date and Symbol are the same, but ratio is different.

                    End If

                Else
                    Return False ' Date and Symbol not present.

                End If

            Else
                Return False ' No splits present.

            End If

            nNumSplits -= 1
            If nNumSplits > 0 Then
                ' Drops the now duplicated last slot so the array length again equals nNumSplits.
                ReDim Preserve atSplits(nNumSplits - 1)
            Else
                ' The empty state is Nothing, not a zero-length array. Add and Remove both check
                ' for Nothing before searching.
                atSplits = Nothing
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Removes the specified split from this instance of CSymbolSplits.
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="dDate">Split date to remove</param>
    ''' <param name="fRatio">Ratio for the removed split</param>
    ''' <returns>True if the split is removed successfully, False if the split is not present 
    ''' or if such a removal would result in an empty structure.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal dDatePosted As Date, ByVal dDate As Date, ByVal fRatio As Single) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Remove"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim tSplit As TypeSplit

            tSplit.dDatePosted = dDatePosted
            tSplit.dDate = dDate
            tSplit.fRatio = fRatio

            Return Remove(tSplit)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Removes the specified splits from this instance of CSymbolSplit.
    ''' The indicated symbol must match this instance.
    ''' </summary>
    ''' <param name="atSplit">Splits to be removed</param>
    ''' <param name="nNumSplits">Number of splits to be removed</param>
    ''' <returns>True if at least one split is removed successfully, False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal atSplit() As TypeSplit, ByVal nNumSplits As Integer) As Boolean
        Const sFUNCTION_NAME As String = "CSymbolSplit.Remove"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim nSplit As Integer
            Dim bRet As Boolean

            ' Walks the input from last to first. Or rather than OrElse, so every element is
            ' tried, and the result is True if any was removed.
            For nSplit = nNumSplits - 1 To 0 Step -1
                bRet = (bRet Or Remove(atSplit(nSplit)))
            Next

            Return bRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Initializes an instance of CSymbolSplits from a specified binary reader.
    ''' </summary>
    ''' <param name="oBin">Binary reader to initialize this instance from.</param>
    ''' <remarks></remarks>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal bTimeStamps As Boolean)
        Const sFUNCTION_NAME As String = "CSymbolSplit.FromBinary"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim nIndex As Integer

            tSymbol.sSymbol = StringFromBinary(oBin)
            ' Layout is the symbol string, an Int16 record count, then each record. A count of 0
            ' gives a zero-length array. Records are kept in file order and not re-sorted, so
            ' lookups rely on the writer having stored them sorted.
            nNumSplits = oBin.ReadInt16()

            ReDim atSplits(nNumSplits - 1)

            For nIndex = 0 To nNumSplits - 1
                atSplits(nIndex).FromBinary(oBin, bTimeStamps)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Writes this instance of CSymbolSplit to a specified binary writer.
    ''' </summary>
    ''' <param name="oBin">Binary writer to target for serialization.</param>
    ''' <remarks></remarks>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal bTimeStamps As Boolean)
        Const sFUNCTION_NAME As String = "CSymbolSplit.ToBinary"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim nIndex As Integer

            StringToBinary(tSymbol.sSymbol, oBin)
            ' The count is written as Int16, so it must be at most 32767; CShort throws
            ' OverflowException above that.
            oBin.Write(CShort(nNumSplits))

            For nIndex = 0 To nNumSplits - 1
                atSplits(nIndex).ToBinary(oBin, bTimeStamps)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Prepares a string representation of the split suitable for logging, etc.
    ''' </summary>
    ''' <returns>String containing string representation of the splits for this instance.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Const sFUNCTION_NAME As String = "CSymbolSplit.ToString"

        Dim sExceptionInfo As String = String.Empty

        Try
            Dim sSplits As String
            Dim nIndex As Integer

            sSplits = "Splits for " & tSymbol.sSymbol & ":" & vbNewLine

            For nIndex = 0 To nNumSplits - 1
                ' Each record goes on its own tab-indented line. The newline before each one
                ' leaves a blank line after the header.
                sSplits &= vbNewLine + vbTab + atSplits(nIndex).ToString
            Next

            Return sSplits

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

    Public Sub CopyTo(ByVal oDst As CSymbolSplit)
        Const sFUNCTION_NAME As String = "CSymbolSplit.CopyTo"

        Dim sExceptionInfo As String = String.Empty

        Try
            ' Copies the records and count only; tSymbol of oDst is left unchanged. TypeSplit is a
            ' structure, so elements are copied by value and later changes to either array do not
            ' affect the other. A count of 0 gives a zero-length array.
            ReDim oDst.atSplits(Me.nNumSplits - 1)
            If Me.atSplits IsNot Nothing Then Me.atSplits.CopyTo(oDst.atSplits, 0)
            oDst.nNumSplits = Me.nNumSplits

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Provides the necessary implementation for sorting an array of CSymbolSplits
    ''' on array.Sort().
    ''' </summary>
    ''' <param name="obj">String to be compared.</param>
    ''' <returns>-1 if Me.tSymbol.sSymbol less than String; 1 if Me.tSymbol.sSymbol greater than String;
    ''' 0 otherwise (equal).</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Const sFUNCTION_NAME As String = "CSymbolSplit.CompareTo"

        Dim sExceptionInfo As String = String.Empty

        Try
            If TypeOf obj Is CSymbolSplit Then
                ' Orders collections by symbol. A TypeSymbol or a plain String can also be passed;
                ' a String is compared with String.CompareTo, which is culture-sensitive.
                Return (Me.tSymbol.CompareTo(CType(obj, CSymbolSplit).tSymbol))

            ElseIf TypeOf obj Is TypeSymbol Then
                Return (Me.tSymbol.CompareTo(CType(obj, TypeSymbol)))

            Else
                Return (Me.tSymbol.sSymbol.CompareTo(DirectCast(obj, String)))

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine _
                + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sExceptionInfo, False)

        End Try

    End Function

End Class
