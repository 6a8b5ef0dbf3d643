' Holds one price record that is either an open/high/low/close/volume bar, an option quote with
' bid, ask and Greeks, or an optionable-stats record, and validates, serializes and compares it
' according to a price type. CheckPrices drives the validation: it copies the bar into a
' caller-supplied corrected quote, then runs the zero, negative, spike and high/low checks in that
' order and stops at the first failure. Each check reads this instance's original prices and
' writes any repair into the copy. FromBinary, ToBinary and Size must agree on the field order and
' count for each price type, because a reader decoding with one type expects exactly the bytes the
' writer produced for it. Every public method wraps its body in a Try whose filter passes native
' exception details to the shared error module for logging.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Explicit layout lets several fields share the same bytes; the price Singles start at offset 2
''' and step by four bytes, the size of a Single.
''' </summary>
<StructLayout(LayoutKind.Explicit)> _
Public Structure TypeQuote
    Implements IComparable

    ''' <summary>
    ''' Records which view of the overlapping fields this instance holds; CompareTo and ToString
    ''' branch on it, while IsEmpty, FromBinary, ToBinary and Size take the type as a parameter
    ''' instead.
    ''' </summary>
    <FieldOffset(0)> Public nPriceType As enuPriceType

    ''' <summary>
    ''' Bar fields, read and written for every price type except optionable stats.
    ''' </summary>
    <FieldOffset(2)> Public fOpen As Single
    <FieldOffset(6)> Public fHigh As Single
    <FieldOffset(10)> Public fLow As Single
    <FieldOffset(14)> Public fClose As Single
    <FieldOffset(18)> Public fVolume As Single

    ''' <summary>
    ''' Option-quote-only fields; offsets 22 through 50 continue the four-byte stride, so an option
    ''' quote spans 13 Singles after the type.
    ''' </summary>
    <FieldOffset(22)> Public fOpenInt As Single
    <FieldOffset(26)> Public fBid As Single
    <FieldOffset(30)> Public fAsk As Single
    <FieldOffset(34)> Public fIV As Single
    <FieldOffset(38)> Public fDelta As Single
    <FieldOffset(42)> Public fGamma As Single
    <FieldOffset(46)> Public fTheta As Single
    <FieldOffset(50)> Public fVega As Single

    ''' <summary>
    ''' fIR sits at offset 2 like fOpen, tIVCalls starts at offset 6 like fHigh, and tIVPuts at
    ''' offset 38 like fDelta, so the optionable-stats fields and the price fields are two views of
    ''' the same bytes; writing one view changes the other, which is why the methods choose fields
    ''' by price type.
    ''' </summary>
    <FieldOffset(2)> Public fIR As Single
    <FieldOffset(6)> Public tIVCalls As TypeIVParams
    <FieldOffset(38)> Public tIVPuts As TypeIVParams

    ''' <summary>
    ''' Copies the five bar values into this instance; because the bar fields overlap fIR and the
    ''' start of tIVCalls, calling it on an optionable-stats record overwrites those values.
    ''' Option-quote fields are left as they were.
    ''' </summary>
    Public Sub SetQuote(ByVal fOpen As Single, _
                        ByVal fHigh As Single, _
                        ByVal fLow As Single, _
                        ByVal fClose As Single, _
                        ByVal fVolume As Single)
        ' Handed to the exception filter and appended to the logged stack text under the native
        ' exception heading.
        Dim sCaption As String = String.Empty

        Try

            Me.fOpen = fOpen
            Me.fHigh = fHigh
            Me.fLow = fLow
            Me.fClose = fClose
            Me.fVolume = fVolume

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            ' Reached only when FilterNativeException returns True for this exception; otherwise
            ' the exception keeps propagating to the caller. After logging, the Sub simply
            ' returns.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Sub

    ''' <summary>
    ''' Validates this quote and reports the first class of error found, with tCorrectedQuote
    ''' receiving any repairs and nPrice the offending prices. Every check reads the original prices
    ''' in Me, not the repaired copy, so a repair made by an earlier check does not influence a
    ''' later one; each check also resets bCorrected, so the flag reflects only the check that ran
    ''' last.
    ''' </summary>
    Public Function CheckPrices(ByRef tCorrectedQuote As TypeQuote, _
                                ByRef nPrice As enuPriceMask, _
                                ByRef bCorrected As Boolean) As enuPriceError
        Dim sCaption As String = String.Empty

        Try

            bCorrected = False
            nPrice = enuPriceMask.enuNone
            ' Seeds the copy with the original bar so each check only has to overwrite the price
            ' it repairs; the copy's other fields keep whatever the caller passed in.
            tCorrectedQuote.SetQuote(Me.fOpen, Me.fHigh, Me.fLow, Me.fClose, Me.fVolume)

            '' Check for zero prices
            If CheckForZeroPrices(False, tCorrectedQuote, nPrice, bCorrected) Then
                ' With Option Strict Off the masked value acts as a Boolean: any nonzero result
                ' means the close bit is set.
                If nPrice And enuPriceMask.enuClose Then
                    Return enuPriceError.enuZero
                ElseIf nPrice <> enuPriceMask.enuClose Then
                    Return enuPriceError.enuZero
                End If
                Return enuPriceError.enuNone
            End If

            '' Check for negative prices
            If CheckForZeroPrices(True, tCorrectedQuote, nPrice, bCorrected) Then
                ' Reached only when no price is zero, so this result means at least one of the
                ' four prices is below zero.
                Return enuPriceError.enuNegative
            End If

            '' Check for price spikes
            If Not CheckForPriceSpikes(tCorrectedQuote, nPrice, bCorrected) Then
                ' By this point all four prices are positive, so the divisions inside the spike
                ' check never divide by zero on this path.
                Return enuPriceError.enuSpike
            End If

            '' Check prices relative to high and low
            If Not CheckHighLowPrices(tCorrectedQuote, nPrice, bCorrected) Then
                Return enuPriceError.enuHighLow
            End If

            '' It's all good
            Return enuPriceError.enuNone

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            ' After logging, the function ends without a Return, so the caller receives the
            ' default value of enuPriceError.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' With bNegative False it flags prices equal to zero, with True it flags prices below zero,
    ''' ORing one bit per offending price into nPrice and returning True if any bit is set. A
    ''' flagged price is repaired in tNewQuote only when the other three prices are all equal, e.g.
    ''' O=0, H=L=C=5 sets the corrected open to 5; otherwise the bad value stays. All tests read Me,
    ''' so one repair never enables another.
    ''' </summary>
    Public Function CheckForZeroPrices(ByVal bNegative As Boolean, _
                                       ByRef tNewQuote As TypeQuote, _
                                       ByRef nPrice As enuPriceMask, _
                                       ByRef bCorrected As Boolean) As Boolean
        Dim sCaption As String = String.Empty

        Try

            bCorrected = False
            nPrice = enuPriceMask.enuNone

            '' Open
            If (Not bNegative And fOpen = 0) OrElse (bNegative And fOpen < 0) Then

                '' Determine whether to correct from close
                If fLow = fHigh And fLow = fClose Then
                    tNewQuote.fOpen = fClose
                    bCorrected = True
                End If

                ' The bit is set whether or not a repair was possible, so callers still see the
                ' price as bad even when bCorrected is True.
                nPrice = nPrice Or enuPriceMask.enuOpen

            End If

            '' High
            If (Not bNegative And fHigh = 0) OrElse (bNegative And fHigh < 0) Then

                '' Determine whether to correct from close
                If fOpen = fLow And fOpen = fClose Then
                    tNewQuote.fHigh = fClose
                    bCorrected = True
                End If

                nPrice = nPrice Or enuPriceMask.enuHigh

            End If

            '' Low
            If (Not bNegative And fLow = 0) OrElse (bNegative And fLow < 0) Then

                '' Determine whether to correct from close
                If fOpen = fHigh And fOpen = fClose Then
                    tNewQuote.fLow = fClose
                    bCorrected = True
                End If

                nPrice = nPrice Or enuPriceMask.enuLow

            End If

            '' Close
            If (Not bNegative And fClose = 0) OrElse (bNegative And fClose < 0) Then

                '' Determine whether to correct from open
                If fOpen = fLow And fOpen = fHigh Then
                    ' Close is the one price repaired from open rather than from close, since
                    ' close is the value being replaced.
                    tNewQuote.fClose = fOpen
                    bCorrected = True
                End If

                nPrice = nPrice Or enuPriceMask.enuClose

            End If

            '' If open is not zero but high, low and close are, correct all by open
            If fOpen <> 0 And fHigh = 0 And fLow = 0 And fClose = 0 Then
                ' Runs regardless of bNegative and catches the case the per-price repairs miss:
                ' with O=4 and H=L=C=0, none of the tests above finds its other three prices
                ' equal, but this step makes the corrected bar 4/4/4/4.
                tNewQuote.fHigh = fOpen
                tNewQuote.fLow = fOpen
                tNewQuote.fClose = fOpen
                bCorrected = True
            End If

            '' Any price errors?
            Return nPrice <> enuPriceMask.enuNone

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Tests open, high, low and close in turn, each against the average of the other three, as the
    ''' absolute difference divided by the tested price; the first price whose ratio exceeds
    ''' DetermineMaxDiffPct replaces nPrice and makes the function return False, while True means no
    ''' spike. Because the denominator is the tested price, a small value among large ones trips
    ''' first: O=1, H=100, L=1, C=1 gives an average of 34 and a ratio of 33 against a limit of 1.5,
    ''' so open is blamed although high is the outlier.
    ''' </summary>
    Public Function CheckForPriceSpikes(ByRef tNewQuote As TypeQuote, _
                                        ByRef nPrice As enuPriceMask, _
                                        ByRef bCorrected As Boolean) As Boolean
        Dim sCaption As String = String.Empty

        Try

            bCorrected = False

            Dim fAverage As Single

            '' Determine max allowed percentage difference based on the highest price
            Dim fMaxDiffPct As Single = Me.DetermineMaxDiffPct

            '' Open must be within certain percentage of average high, low and close
            fAverage = (fHigh + fLow + fClose) / 3
            ' A zero price divides by zero in Single arithmetic, giving infinity, which is
            ' flagged, or NaN when the average is also zero, which is not flagged since
            ' comparisons with NaN are False.
            If Math.Abs((fOpen - fAverage) / fOpen) > fMaxDiffPct Then

                '' Determine whether to correct by close
                If fOpen = 0 And fLow = fHigh And fLow = fClose Then
                    ' This repair needs a zero open, which CheckPrices never passes here because
                    ' zero prices are caught by the earlier check.
                    tNewQuote.fOpen = fClose
                    bCorrected = True
                End If
                nPrice = enuPriceMask.enuOpen
                Return False

            Else

                ' Each later test runs only when every earlier price passed, so at most one price
                ' is flagged per call.
                fAverage = (fOpen + fLow + fClose) / 3
                If Math.Abs((fHigh - fAverage) / fHigh) > fMaxDiffPct Then

                    '' Determine whether to correct by close
                    If fHigh = 0 And fOpen = fLow And fOpen = fClose Then
                        tNewQuote.fHigh = fClose
                        bCorrected = True
                    End If
                    nPrice = enuPriceMask.enuHigh
                    Return False

                Else

                    fAverage = (fOpen + fHigh + fClose) / 3
                    If Math.Abs((fLow - fAverage) / fLow) > fMaxDiffPct Then

                        '' Determine whether to correct by close
                        If fLow = 0 And fOpen = fHigh And fOpen = fClose Then
                            tNewQuote.fLow = fClose
                            bCorrected = True
                        End If
                        nPrice = enuPriceMask.enuLow
                        Return False

                    Else

                        fAverage = (fOpen + fHigh + fLow) / 3
                        If Math.Abs((fClose - fAverage) / fClose) > fMaxDiffPct Then

                            '' Determine whether to correct by open
                            If fClose = 0 And fOpen = fLow And fOpen = fHigh Then
                                tNewQuote.fClose = fOpen
                                bCorrected = True
                            End If
                            nPrice = enuPriceMask.enuClose
                            Return False

                        End If

                    End If

                End If

            End If

            '' It's all good
            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Fixes at most one price per call: if high is below any other price it becomes their maximum,
    ''' e.g. O=10, H=9, L=8, C=11 corrects high to 11, and the low test is skipped; otherwise a low
    ''' above any other price becomes their minimum. Both tests use Me's original values, so the low
    ''' repair's minimum includes the uncorrected high. Returns False when a correction was made and
    ''' True when the bar is consistent.
    ''' </summary>
    Public Function CheckHighLowPrices(ByRef tNewQuote As TypeQuote, _
                                       ByRef nPrice As enuPriceMask, _
                                       ByRef bCorrected As Boolean) As Boolean
        Dim sCaption As String = String.Empty

        Try

            bCorrected = False

            '' High must be higher than open, low and close
            If fHigh < fOpen Or fHigh < fClose Or fHigh < fLow Then
                tNewQuote.fHigh = Math.Max(fOpen, Math.Max(fLow, fClose))
                nPrice = enuPriceMask.enuHigh
                bCorrected = True
                Return False
            End If

            '' Low must be lower than open, high and close
            If fLow > fOpen Or fLow > fClose Or fLow > fHigh Then
                tNewQuote.fLow = Math.Min(fOpen, Math.Min(fHigh, fClose))
                nPrice = enuPriceMask.enuLow
                bCorrected = True
                Return False
            End If

            '' It's all good
            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Picks the allowed ratio from the largest of the four prices, allowing wider swings for
    ''' cheaper prices: a maximum of 0.05 gives 50, 7 gives 3, and 10 or more gives 1.5. The result
    ''' is compared directly against |price - average| / price, and volume plays no part.
    ''' </summary>
    Private Function DetermineMaxDiffPct() As Single

        Dim fMaxOHLC As Single = Math.Max(fOpen, Math.Max(fHigh, Math.Max(fLow, fClose)))
        If fMaxOHLC < 0.001 Then
            Return 200
        ElseIf fMaxOHLC < 0.01 Then
            Return 100
        ElseIf fMaxOHLC < 0.1 Then
            Return 50
        ElseIf fMaxOHLC < 1 Then
            Return 25
        ElseIf fMaxOHLC < 5 Then
            Return 10
        ElseIf fMaxOHLC < 10 Then
            Return 3
        Else
            Return 1.5
        End If

    End Function

    ''' <summary>
    ''' Treats a record as empty when every field the given type stores is zero: fIR and both IV
    ''' parameter sets for optionable stats; nine fields for option quotes, leaving out delta,
    ''' gamma, theta and vega; open, high, low, close and volume for all other types. The type comes
    ''' from the parameter, not from the nPriceType field.
    ''' </summary>
    Public Function IsEmpty(ByVal nPriceType As modPrilaVikStorage.enuPriceType) As Boolean
        Dim sCaption As String = String.Empty

        Try

            If nPriceType = enuPriceType.enuOptionableStats Or nPriceType = enuPriceType.enuOptionableStatsV2 Then
                Return fIR = 0 AndAlso tIVCalls.IsEmpty(nPriceType) AndAlso tIVPuts.IsEmpty(nPriceType)
            ElseIf nPriceType = enuPriceType.enuOptionQuote Then
                Return ((fOpen = 0) And (fHigh = 0) And (fLow = 0) And (fClose = 0) And (fVolume = 0) And (fOpenInt = 0) And _
                       (fIV = 0) And (fBid = 0) And (fAsk = 0))
            Else
                Return ((fOpen = 0) And (fHigh = 0) And (fLow = 0) And (fClose = 0) And (fVolume = 0))
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads one record in exactly the order ToBinary writes it and stamps the type onto
    ''' nPriceType, so CompareTo and ToString later pick the matching fields. An unknown type throws
    ''' inside the Try, so whether the caller sees it depends on the filter.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As IO.BinaryReader, ByVal nPriceType As enuPriceType)
        Dim sCaption As String = String.Empty

        Try

            Me.nPriceType = nPriceType

            Select Case nPriceType
                Case enuPriceType.enuClose
                    ' A close-only record carries one Single; copying it into open, high and low
                    ' makes the bar flat so the OHLC checks and comparisons work on it. fVolume is
                    ' not read and keeps its previous value.
                    Me.fClose = oBin.ReadSingle
                    Me.fOpen = fClose
                    Me.fHigh = fClose
                    Me.fLow = fClose
                Case enuPriceType.enuOHLC
                    Me.fOpen = oBin.ReadSingle
                    Me.fHigh = oBin.ReadSingle
                    Me.fLow = oBin.ReadSingle
                    Me.fClose = oBin.ReadSingle
                    Me.fVolume = oBin.ReadSingle
                Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
                    ' fIR comes first, then calls, then puts, matching ToBinary; each IV parameter
                    ' set decodes its own bytes.
                    Me.fIR = oBin.ReadSingle
                    Me.tIVCalls.FromBinary(oBin, nPriceType)
                    Me.tIVPuts.FromBinary(oBin, nPriceType)
                Case enuPriceType.enuOptionQuote
                    Me.fOpen = oBin.ReadSingle
                    Me.fHigh = oBin.ReadSingle
                    Me.fLow = oBin.ReadSingle
                    Me.fClose = oBin.ReadSingle
                    Me.fVolume = oBin.ReadSingle
                    Me.fOpenInt = oBin.ReadSingle
                    Me.fBid = oBin.ReadSingle
                    Me.fAsk = oBin.ReadSingle
                    Me.fIV = oBin.ReadSingle
                    Me.fDelta = oBin.ReadSingle
                    Me.fGamma = oBin.ReadSingle
                    Me.fTheta = oBin.ReadSingle
                    Me.fVega = oBin.ReadSingle
                Case Else
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the fields the given type stores, in the order FromBinary reads them; a
    ''' close-only record drops open, high, low and volume. It also sets nPriceType on this
    ''' instance, so a later CompareTo or ToString uses the type last written.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As IO.BinaryWriter, ByVal nPriceType As enuPriceType)
        Dim sCaption As String = String.Empty

        Try

            Me.nPriceType = nPriceType

            Select Case nPriceType
                Case enuPriceType.enuClose
                    oBin.Write(fClose)
                Case enuPriceType.enuOHLC
                    oBin.Write(fOpen)
                    oBin.Write(fHigh)
                    oBin.Write(fLow)
                    oBin.Write(fClose)
                    oBin.Write(fVolume)
                Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
                    oBin.Write(fIR)
                    Me.tIVCalls.ToBinary(oBin, nPriceType)
                    Me.tIVPuts.ToBinary(oBin, nPriceType)
                Case enuPriceType.enuOptionQuote
                    oBin.Write(fOpen)
                    oBin.Write(fHigh)
                    oBin.Write(fLow)
                    oBin.Write(fClose)
                    oBin.Write(fVolume)
                    oBin.Write(fOpenInt)
                    oBin.Write(fBid)
                    oBin.Write(fAsk)
                    oBin.Write(fIV)
                    oBin.Write(fDelta)
                    oBin.Write(fGamma)
                    oBin.Write(fTheta)
                    oBin.Write(fVega)
                Case Else
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Sub

    ''' <summary>
    ''' Gives the byte length ToBinary writes for the type, with Len of a Single being 4: 4 bytes
    ''' for close-only, 20 for OHLC, 52 for an option quote, and 4 plus twice the IV parameter size
    ''' for optionable stats. Keep the counts 1, 5 and 13 in step with the fields ToBinary writes.
    ''' </summary>
    Public Shared Function Size(ByVal nPriceType As enuPriceType) As Integer
        Dim sCaption As String = String.Empty

        Try

            Select Case nPriceType
                Case enuPriceType.enuClose
                    Return 1 * Len(CSng(0))
                Case enuPriceType.enuOHLC
                    Return 5 * Len(CSng(0))
                Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
                    Return Len(CSng(0)) + 2 * TypeIVParams.Size(nPriceType)
                Case enuPriceType.enuOptionQuote
                    Return 13 * Len(CSng(0))
                Case Else
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Orders two quotes field by field and returns the first nonzero comparison, after rounding
    ''' each price to nDecimals places and scaling each volume by nShares, so tiny float differences
    ''' do not count as changes. Which fields are compared depends only on this instance's
    ''' nPriceType; the other quote's type is ignored.
    ''' </summary>
    Public Function CompareTo(ByVal tQuote As TypeQuote, _
                              ByVal nDecimals As Integer, _
                              ByVal nShares As Integer) As Integer
        Dim sCaption As String = String.Empty

        Try

            Dim nReturn As Integer

            If Me.nPriceType = enuPriceType.enuOptionableStats Or Me.nPriceType = enuPriceType.enuOptionableStatsV2 Then
                ' Math.Round on a Single widens it to Double and rounds half to even; nDecimals
                ' outside 0 to 15 makes it throw.
                nReturn = Math.Round(Me.fIR, nDecimals).CompareTo(Math.Round(tQuote.fIR, nDecimals))
                If nReturn <> 0 Then Return nReturn

                nReturn = Me.tIVCalls.CompareTo(tQuote.tIVCalls, Me.nPriceType, nDecimals)
                If nReturn <> 0 Then Return nReturn

                nReturn = Me.tIVPuts.CompareTo(tQuote.tIVPuts, Me.nPriceType, nDecimals)
                If nReturn <> 0 Then Return nReturn
            Else

                '' Open
                nReturn = Math.Round(Me.fOpen, nDecimals).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
                If nReturn <> 0 Then Return nReturn

                '' High
                nReturn = Math.Round(Me.fHigh, nDecimals).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
                If nReturn <> 0 Then Return nReturn

                '' Low
                nReturn = Math.Round(Me.fLow, nDecimals).CompareTo(Math.Round(tQuote.fLow, nDecimals))
                If nReturn <> 0 Then Return nReturn

                '' Close
                nReturn = Math.Round(Me.fClose, nDecimals).CompareTo(Math.Round(tQuote.fClose, nDecimals))
                If nReturn <> 0 Then Return nReturn

                '' Volume
                nReturn = CLng(Me.fVolume / nShares).CompareTo(CLng(tQuote.fVolume / nShares))
                If nReturn <> 0 Then Return nReturn

                ' Option-quote fields are compared only when this instance is an option quote, and
                ' after the bar fields, so the Greeks have the lowest priority.
                If Me.nPriceType = enuPriceType.enuOptionQuote Then

                    '' OpenInt
                    nReturn = Math.Round(Me.fOpenInt, nDecimals).CompareTo(Math.Round(tQuote.fOpenInt, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Bid
                    nReturn = Math.Round(Me.fBid, nDecimals).CompareTo(Math.Round(tQuote.fBid, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Ask
                    nReturn = Math.Round(Me.fAsk, nDecimals).CompareTo(Math.Round(tQuote.fAsk, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' IV
                    nReturn = Math.Round(Me.fIV, nDecimals).CompareTo(Math.Round(tQuote.fIV, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Delta
                    nReturn = Math.Round(Me.fDelta, nDecimals).CompareTo(Math.Round(tQuote.fDelta, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Gamma
                    nReturn = Math.Round(Me.fGamma, nDecimals).CompareTo(Math.Round(tQuote.fGamma, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Theta
                    nReturn = Math.Round(Me.fTheta, nDecimals).CompareTo(Math.Round(tQuote.fTheta, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                    '' Vega
                    nReturn = Math.Round(Me.fVega, nDecimals).CompareTo(Math.Round(tQuote.fVega, nDecimals))
                    If nReturn <> 0 Then Return nReturn

                End If

            End If

            Return 0

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' IComparable version of the comparison above, with exact Single comparisons and no rounding
    ''' or volume scaling, so two quotes the rounded overload treats as equal can still differ here.
    ''' obj must hold a TypeQuote; any other type fails the CType conversion.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim sCaption As String = String.Empty

        Try

            Dim nReturn As Integer
            Dim tQuote As TypeQuote = CType(obj, TypeQuote)

            If Me.nPriceType = enuPriceType.enuOptionableStats Or Me.nPriceType = enuPriceType.enuOptionableStatsV2 Then
                nReturn = Me.fIR.CompareTo(tQuote.fIR)
                If nReturn <> 0 Then Return nReturn

                ' Delegates to the IV parameter sets' own single-argument comparison.
                nReturn = Me.tIVCalls.CompareTo(tQuote.tIVCalls)
                If nReturn <> 0 Then Return nReturn

                nReturn = Me.tIVPuts.CompareTo(tQuote.tIVPuts)
                If nReturn <> 0 Then Return nReturn
            Else

                '' Open
                nReturn = Me.fOpen.CompareTo(tQuote.fOpen)
                If nReturn <> 0 Then Return nReturn

                '' High
                nReturn = Me.fHigh.CompareTo(tQuote.fHigh)
                If nReturn <> 0 Then Return nReturn

                '' Low
                nReturn = Me.fLow.CompareTo(tQuote.fLow)
                If nReturn <> 0 Then Return nReturn

                '' Close
                nReturn = Me.fClose.CompareTo(tQuote.fClose)
                If nReturn <> 0 Then Return nReturn

                '' Volume
                nReturn = Me.fVolume.CompareTo(tQuote.fVolume)
                If nReturn <> 0 Then Return nReturn

                If Me.nPriceType = enuPriceType.enuOptionQuote Then
                    '' OpenInt
                    nReturn = Me.fOpenInt.CompareTo(tQuote.fOpenInt)
                    If nReturn <> 0 Then Return nReturn

                    '' Bid
                    nReturn = Me.fBid.CompareTo(tQuote.fBid)
                    If nReturn <> 0 Then Return nReturn

                    '' Ask
                    nReturn = Me.fAsk.CompareTo(tQuote.fAsk)
                    If nReturn <> 0 Then Return nReturn

                    '' IV
                    nReturn = Me.fIV.CompareTo(tQuote.fIV)
                    If nReturn <> 0 Then Return nReturn

                    '' Delta
                    nReturn = Me.fDelta.CompareTo(tQuote.fDelta)
                    If nReturn <> 0 Then Return nReturn

                    '' Gamma
                    nReturn = Me.fGamma.CompareTo(tQuote.fGamma)
                    If nReturn <> 0 Then Return nReturn

                    '' Theta
                    nReturn = Me.fTheta.CompareTo(tQuote.fTheta)
                    If nReturn <> 0 Then Return nReturn

                    '' Vega
                    nReturn = Me.fVega.CompareTo(tQuote.fVega)
                    If nReturn <> 0 Then Return nReturn

                End If

            End If

            Return 0

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a text form from the fields selected by nPriceType: optionable stats show only the
    ''' two IV parameter sets, not fIR; option quotes list all 13 values; every other type,
    ''' including close-only, shows the five bar values. Format with "G" uses the current culture's
    ''' general number format.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sCaption As String = String.Empty

        Try

            Select Case Me.nPriceType
                Case enuPriceType.enuOptionableStats, enuPriceType.enuOptionableStatsV2
                    Return String.Format("IVC={0},IVP={1}", Me.tIVCalls.ToString, Me.tIVPuts.ToString)
                Case enuPriceType.enuOptionQuote
                    Return String.Format("O={0},H={1},L={2},C={3},V={4},OI={5},Bid={6},Ask={7},IV={8},Delta={9},Gamma={10},Theta={11},Vega={12}", _
                                         Format(Me.fOpen, "G"), Format(Me.fHigh, "G"), Format(Me.fLow, "G"), Format(Me.fClose, "G"), _
                                         Format(Me.fVolume, "G"), Format(Me.fOpenInt, "G"), Format(Me.fBid, "G"), Format(Me.fAsk, "G"), _
                                         Format(Me.fIV, "G"), Format(Me.fDelta, "G"), Format(Me.fGamma, "G"), Format(Me.fTheta, "G"), _
                                         Format(Me.fVega, "G"))
                Case Else
                    Return String.Format("O={0},H={1},L={2},C={3},V={4}", _
                                         Format(Me.fOpen, "G"), Format(Me.fHigh, "G"), Format(Me.fLow, "G"), Format(Me.fClose, "G"), _
                                         Format(Me.fVolume, "G"))
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCaption)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCaption, False)
        End Try

    End Function

End Structure
