' Defines the bit layout of an integer trading signal and the stateless helpers that read it.
' Signals travel in one of two forms: a sparse pair of arrays (signal values plus the bar record
' each belongs to), or a dense array with one entry per bar. The ConvertSignalsToArray and
' ConvertArrayToSignals routines move data between these two forms. The classification functions
' test fixed bit groups in a fixed priority order, reducing a signal to a direction, an enuSignals
' value, a negative ID code or a readable name. Several build on each other: SigMaskToString and
' SigName call SigExitName, and ConvertSignalToSignalEnum calls GetThePendingSignalType and
' SignalEnum. Nothing is shared between calls; every routine wraps its body in the same filtered
' Catch that reports through LogError.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

Public Module modSignals
    ''' <summary>
    ''' Long is +1 and Short is -1, so the value can serve directly as a sign factor, and None is 0.
    ''' The Guid attribute fixes the COM identity of the enum type.
    ''' </summary>
    <Guid("5951FFD1-ED46-43A5-A61E-AB0FC42F1ECC")>
    Public Enum enuSigSign
        enuNone = 0
        enuLong = 1
        enuShort = -1
    End Enum

    'Signal bits
    Public Const SIG_SIG_MASK As Integer =      &H7
    ''' <summary>
    ''' The lowest three bits (SIG_SIG_MASK, &amp;H7) hold the plain long, short and reset flags.
    ''' SignalEnum and the Short MaskSignal overload test LONG before any other bit, so a value
    ''' carrying LONG together with lower-priority bits is reported as long.
    ''' </summary>
    Public Const SIG_LONG As Integer =          &H1
    Public Const SIG_SHORT As Integer =         &H2
    Public Const SIG_RESET As Integer =         &H4
    ''' <summary>
    ''' SIG_NONETRIGGERED is compared by whole-value equality in both MaskSignal overloads. Only the
    ''' value 8 on its own maps to ID_DASH; 8 combined with other bits goes through the remaining
    ''' tests.
    ''' </summary>
    Public Const SIG_NONETRIGGERED As Integer = &H8
    ''' <summary>
    ''' The pending group covers bits 11 to 13: &amp;H3800 = PENDING_EXIT &amp;H800 + PENDING_LONG
    ''' &amp;H1000 + PENDING_SHORT &amp;H2000. SigSign, PureSigSign, the Integer MaskSignal and
    ''' GetThePendingSignalType read the long and short pending bits.
    ''' </summary>
    Public Const SIG_PENDING_MASK As Integer =  &H3800
    Public Const SIG_PENDING_EXIT As Integer =  &H800
    Public Const SIG_PENDING_LONG As Integer =  &H1000
    Public Const SIG_PENDING_SHORT As Integer = &H2000
    ''' <summary>
    ''' SIG_ENTER has the same value, &amp;H8, as SIG_NONETRIGGERED, so a bit test cannot tell them
    ''' apart. SigName prints ENTER for either, and the bit is also part of ALL_ENTRY_MASK.
    ''' </summary>
    Public Const SIG_ENTER As Integer =         &H8
    ''' <summary>
    ''' The trading bits are 14 and 15 and are declared Long. In a 16-bit Short signal, bit 15 is
    ''' the sign bit, so &amp;H8000 reads there as -32768; this is why the decimal constants below
    ''' are negative. Masking a Short with these Long constants widens it with sign extension, so
    ''' -32768 And &amp;H8000L still yields &amp;H8000.
    ''' </summary>
    Public Const SIG_TRADING_MASK As Long =     &HC000L
    Public Const SIG_TRADING_LONG As Long =     &H4000L
    Public Const SIG_TRADING_SHORT As Long =    &H8000L

    ''' <summary>
    ''' The X bits are 9 and 10 (XLONG &amp;H200, XSHORT &amp;H400). MakeFullSignal turns them into
    ''' the plain LONG or SHORT bit, SigSign counts them as a direction, PureSigSign ignores them,
    ''' and SignalEnum maps either one to enuSignalsExit.
    ''' </summary>
    Public Const SIG_XSIG_MASK As Integer =     &H600
    Public Const SIG_XLONG As Integer =         &H200
    Public Const SIG_XSHORT As Integer =        &H400

    ''' <summary>
    ''' Bits 4 to 8 hold one exit code rather than independent flags. SigExitName selects on the
    ''' whole masked value, the cloaked constants are codes inside this field, and both MaskSignal
    ''' overloads and ConvertSignalToSignalEnum treat the all-ones value &amp;H1F0 differently from
    ''' every other nonzero code.
    ''' </summary>
    Public Const SIG_EXIT_MASK As Integer =     &H1F0
    ''' <summary>
    ''' Bits 16 to 19 are separate order flags: enter long and enter short in the low pair, exit
    ''' long and exit short in the high pair. SigOrderName names a masked value only when exactly
    ''' one of the four is set.
    ''' </summary>
    Public Const SIG_ORDER_MASK As Integer =    &HF0000          'all orders status mask
    Public Const SIG_ORDER_ENTER_MASK As Integer =   &H30000     'enter orders status mask
    Public Const SIG_ORDER_ENTER_LONG As Integer =   &H10000     'long order signals
    Public Const SIG_ORDER_ENTER_SHORT As Integer =  &H20000     'short order signals
    Public Const SIG_ORDER_EXIT_MASK As Integer =   &HC0000      'exit orders status mask
    Public Const SIG_ORDER_EXIT_LONG As Integer =   &H40000      'exit long order signals
    Public Const SIG_ORDER_EXIT_SHORT As Integer =  &H80000      'exit short order signals
    Public Const SIG_ORDER_CANCELED As Integer =    &H100000     'entry/exit order signals are cancelled
    ''' <summary>
    ''' REENTRY (bit 21) and REVERSING (bit 22) are read in this module only through ALL_ENTRY_MASK.
    ''' </summary>
    Public Const SIG_ORDER_REENTRY As Integer =     &H200000
    Public Const SIG_ORDER_REVERSING As Integer =     &H400000
    ''' <summary>
    ''' Bits 24 to 27 hold one 4-bit order type code, not flags. Codes 1 to 7 name the types listed
    ''' here and &amp;HF marks end of data, so SigOrderTypeName compares the masked value for
    ''' equality. For example, &amp;H3000000 is market-on-close, while codes 8 to E fall to its
    ''' Unknown branch.
    ''' </summary>
    Public Const SIG_ORDER_TYPE_MASK As Integer =    &HF000000   'order type mask
    Public Const SIG_ORDER_STOPMARKET As Integer =   &H1000000
    Public Const SIG_ORDER_STOPLIMIT As Integer =    &H2000000
    Public Const SIG_ORDER_MARKETONCLOSE As Integer =   &H3000000
    Public Const SIG_ORDER_MARKETONOPEN As Integer =    &H4000000
    Public Const SIG_ORDER_MARKETRANGE As Integer =     &H5000000
    Public Const SIG_ORDER_LIMITRANGE As Integer =      &H6000000
    Public Const SIG_ORDER_TRADEPLAN As Integer =       &H7000000
    Public Const SIG_ORDER_ENDOFDATA As Integer =       &HF000000    'end-of-data

    'Special signal types
    Public Const SIG_CLOAKED_LONG As Integer =  &HA0
    ''' <summary>
    ''' Both cloaked values are codes inside the exit field (&amp;HA0 and &amp;HB0 lie within
    ''' &amp;H1F0). SigName and the Short MaskSignal compare the masked exit field to them for
    ''' equality, and the latter maps them to ID_XLONG and ID_XSHORT.
    ''' </summary>
    Public Const SIG_CLOAKED_SHORT As Integer =  &HB0

    'Helper constants
    Public Const ALL_EXIT_MASK As Integer = SIG_ORDER_TYPE_MASK Or SIG_ORDER_EXIT_MASK Or SIG_PENDING_EXIT Or SIG_EXIT_MASK
    ''' <summary>
    ''' ALL_EXIT_MASK evaluates to &amp;HF0C09F0: type code, order exit bits, pending exit and exit
    ''' field. ALL_ENTRY_MASK evaluates to &amp;H633E0F: reversing, reentry, order enter bits, every
    ''' pending bit, X bits, low signal bits and the enter bit. PENDING_EXIT therefore belongs to
    ''' both helpers.
    ''' </summary>
    Public Const ALL_ENTRY_MASK As Integer = SIG_ORDER_REVERSING Or SIG_ORDER_REENTRY Or SIG_ORDER_ENTER_MASK Or SIG_PENDING_MASK Or SIG_XSIG_MASK Or SIG_SIG_MASK Or SIG_ENTER

    'Binary signals expressed in decimal format
    Public Const SIG_nSHORTENTERTRADINGSHORT As Short = -32758
    ''' <summary>
    ''' These are 16-bit patterns written as signed decimals. -32768 is &amp;H8000 (trading short
    ''' alone), -32766 is &amp;H8002 (trading short plus SHORT), -31744 is &amp;H8400 (trading short
    ''' plus XSHORT), and -32758 is &amp;H800A (trading short, SHORT and ENTER).
    ''' </summary>
    Public Const SIG_nTRADINGSHORTSHORT As Short = -32766
    Public Const SIG_nTRADINGSHORTXSHORT As Short = -31744
    Public Const SIG_nTRADINGSHORT As Short = -32768

    'conststants used for the purpose of Byte arrays containing signals as opposed to full signals
    Public Const ID_ENTER_LONG As Short = -1        'Long Enter pending
    ''' <summary>
    ''' The ID codes are the compact per-bar values returned by the MaskSignal overloads and named
    ''' by MaskSignalName, and all of them are negative. ID_ENTER_LONG and ID_ENTER_SHORT come only
    ''' from the Integer overload, because the Short overload never tests the pending bits.
    ''' </summary>
    Public Const ID_ENTER_SHORT As Short = -2       'Short Enter pending
    Public Const ID_LONG As Short = -3
    Public Const ID_SHORT As Short = -4
    Public Const ID_XLONG As Short = -5
    Public Const ID_XSHORT As Short = -6
    Public Const ID_IN_LONG As Short = -7
    Public Const ID_IN_SHORT As Short = -8
    Public Const ID_EXIT As Short = -9
    Public Const ID_DASH As Short = -11
    ''' <summary>
    ''' ID_NOSIG (-10) is the preset result of both MaskSignal overloads and is returned when no
    ''' test matches. ID_DASH (-11) comes only from the exact SIG_NONETRIGGERED value.
    ''' </summary>
    Public Const ID_NOSIG As Short = -10

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Create signals array based on Signal-Record arrays
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ConvertSignalsToArray(ByVal anSig() As Integer, _
                                        ByVal anRec() As Integer, _
                                        ByVal nNumSig As Integer, _
                                        ByVal nNumRec As Integer) As Integer()

        Dim asSigArray() As Integer
        Dim sError As String = String.Empty

        Try

            ' ReDim to nNumRec - 1 gives nNumRec zero-filled slots, so every bar without a signal
            ' stays 0. An nNumRec of 0 yields an empty array.
            ReDim asSigArray(nNumRec - 1)
            Dim n As Integer

            For n = 0 To nNumSig - 1
                ' Each record number is used as an index, so it must lie in 0..nNumRec-1, and
                ' nNumSig must not exceed either input's length; otherwise an
                ' IndexOutOfRangeException is raised. Two entries with the same record leave the
                ' later one. Example: anSig {5, 2}, anRec {1, 3}, nNumSig 2, nNumRec 4 gives {0,
                ' 5, 0, 2}.
                asSigArray(anRec(n)) = anSig(n)     'assign signals to every bar, if needed
            Next

            ConvertSignalsToArray = asSigArray

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            ' The When filter decides the outcome. The exception is caught and logged here, with
            ' sError appended under the native-exception heading, only when FilterNativeException
            ' returns True; otherwise it propagates to the caller. After a logged error the
            ' function returns Nothing, because its result was never assigned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Create signals array based on Signal-Record arrays
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ConvertSignalsToArray(ByVal anSig() As Integer, _
                                        ByVal anRec() As Short, _
                                        ByVal nNumSig As Integer, _
                                        ByVal nNumRec As Integer) As Integer()

        ' Same scatter as the overload above, but the record numbers arrive as Short. That is the
        ' form ConvertArrayToSignals and the compacting Sub produce, so their output can be passed
        ' straight in; Short indexes widen to Integer without change.
        Dim asSigArray() As Integer
        Dim sError As String = String.Empty

        Try

            ReDim asSigArray(nNumRec - 1)
            Dim n As Integer

            For n = 0 To nNumSig - 1
                asSigArray(anRec(n)) = anSig(n)     'assign signals to every bar, if needed
            Next

            ConvertSignalsToArray = asSigArray

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    ''' <summary>
    ''' Same scatter again, except the sources are enuSignals values stored with CInt. The dense
    ''' result therefore holds enum numbers rather than signal bit masks.
    ''' </summary>
    Public Function ConvertSignalsToArray(ByVal anSig() As enuSignals, _
                                         ByVal anRec() As Integer, _
                                         ByVal nNumSig As Integer, _
                                         ByVal nNumRec As Integer) As Integer()

        Dim asSigArray() As Integer
        Dim n As Integer
        Dim sError As String = String.Empty

        Try

            ReDim asSigArray(nNumRec - 1)

            For n = 0 To nNumSig - 1
                asSigArray(anRec(n)) = CInt(anSig(n))     'assign signals to every bar, if needed
            Next

            ConvertSignalsToArray = asSigArray

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    ''' <summary>
    ''' Compacts a record-ordered list. An entry whose record is not greater than the last kept
    ''' record is ORed into that kept entry instead of getting its own slot, so anRecSrc must be
    ''' non-decreasing. nNumSig is both the input count and, on return, the count kept. Example:
    ''' records {3, 3, 5} with values {1, &amp;H200, 2} give anSig {&amp;H201, 2, 0}, anRec {3, 5,
    ''' 0} and nNumSig 2.
    ''' </summary>
    Public Sub ConvertSignalsToArray(ByVal anSigSrc() As enuSignals, _
                                     ByVal anRecSrc() As Integer, _
                                     ByRef nNumSig As Integer, _
                                     ByRef anSig() As Integer, _
                                     ByRef anRec() As Short)

        Dim sError As String = String.Empty
        Dim n, nIdx As Integer

        Try

            ' Both outputs are sized to the input count and never shrunk, so slots from the
            ' returned nNumSig onward keep 0. Callers must use nNumSig, not the array length.
            ReDim anSig(nNumSig - 1)
            ReDim anRec(nNumSig - 1)

            ' Starting at -1 makes the first entry always open a new slot, provided record numbers
            ' are 0 or more.
            Dim nRec As Integer = -1

            For n = 0 To nNumSig - 1

                'collapse dups into a single signal 
                If anRecSrc(n) > nRec Then

                    anSig(nIdx) = anSigSrc(n)
                    ' CShort raises an OverflowException for a record number above 32767.
                    anRec(nIdx) = CShort(anRecSrc(n))
                    nRec = anRecSrc(n)
                    nIdx += 1

                Else

                    ' A repeated record merges into the previous kept entry, and the bits of both
                    ' survive.
                    anSig(nIdx - 1) = anSig(nIdx - 1) Or anSigSrc(n)

                End If


            Next

            ' nNumSig is written only when the loop completes; after a caught exception it still
            ' holds the input count.
            nNumSig = nIdx

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub
    ''' <summary>
    ''' Inverse of the scatter overloads. It walks a dense per-bar array and collects every nonzero
    ''' value together with its bar index, so a bar whose value is 0 counts as having no signal. It
    ''' returns the number collected. Example: {0, 5, 0, 2} with nNumRec 4 gives anSig {5, 2}, anRec
    ''' {1, 3} and returns 2.
    ''' </summary>
    Public Function ConvertArrayToSignals(ByVal anSigSrc() As Integer, _
                                          ByVal nNumRec As Integer, _
                                          ByRef anSig() As Integer, _
                                          ByRef anRec() As Short) As Integer

        Dim sError As String = String.Empty
        Dim n, nIdx As Integer

        Try

            ' The outputs are sized for the worst case, where every bar is nonzero, and trimmed
            ' after the scan.
            ReDim anSig(nNumRec - 1)
            ReDim anRec(nNumRec - 1)

            For n = 0 To nNumRec - 1

                If anSigSrc(n) <> 0 Then

                    anSig(nIdx) = anSigSrc(n)
                    ' The bar index is stored as Short, so a nonzero bar beyond 32767 raises an
                    ' OverflowException.
                    anRec(nIdx) = CShort(n)
                    nIdx += 1

                End If

            Next

            If nIdx > 0 Then

                ReDim Preserve anSig(nIdx - 1)
                ReDim Preserve anRec(nIdx - 1)

            Else

                ' With no signals, both outputs become Nothing rather than empty arrays, so
                ' callers should check the returned count of 0 before touching them.
                anSig = Nothing
                anRec = Nothing

            End If

            ConvertArrayToSignals = nIdx

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Direction of the given signal
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SigSign(ByVal nSig As Integer) As enuSigSign

        Dim sError As String = String.Empty
        ' The long bits (LONG, XLONG, PENDING_LONG) are tested first, so a value with both a long
        ' and a short bit is reported as enuLong. Example: &H400 (XSHORT alone) gives enuShort
        ' here, whereas PureSigSign returns enuNone for it. A caught exception leaves enuNone.
        Try
            'to deal with exits triggered with techIndicators one can not solely rely only on contents of signal
            'Let's check if the entrySig has been recorded
            If (nSig And (SIG_LONG Or SIG_XLONG Or SIG_PENDING_LONG)) <> 0 Then

                SigSign = enuSigSign.enuLong

            ElseIf (nSig And (SIG_SHORT Or SIG_XSHORT Or SIG_PENDING_SHORT)) <> 0 Then

                SigSign = enuSigSign.enuShort

            Else

                'Signal has nothing
                SigSign = enuSigSign.enuNone

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try

    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Convert from signal  with x to full signal
    'if returns True , nSig is full signal, otherwise - nSig already full signal
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function MakeFullSignal(ByRef nSig As Integer) As Boolean

        Dim sError As String = String.Empty

        ' Rewrites nSig in place: an X bit is cleared and replaced by the plain bit of the same
        ' side, and every other bit is kept. Example: &H210 → (&H210 And Not &H200) Or 1 = &H11,
        ' returning True. XLONG is checked first, so with both X bits set only XLONG converts. A
        ' zero value or one without X bits is left unchanged and returns False, the Boolean
        ' default.
        Try

            If nSig <> 0 Then   'signal

                If (nSig And SIG_XLONG) <> 0 Then

                    nSig = (nSig And (Not SIG_XLONG)) Or SIG_LONG
                    Return True

                ElseIf (nSig And SIG_XSHORT) <> 0 Then

                    nSig = (nSig And (Not SIG_XSHORT)) Or SIG_SHORT
                    Return True

                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try

    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'pure direction of the given signal reagrdless of trading status
    'this function is used in tracking of priototy systems in particular
    'Also for the purpose of surface of full signal sign
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function PureSigSign(ByVal nSig As Integer) As enuSigSign

        Dim sError As String = String.Empty

        ' Same priority as SigSign, but only plain and pending bits give a direction. An X bit
        ' alone, trading bits or order bits all yield enuNone.
        Try
            'to deal with exits triggered with techIndicators one can not solely rely only on contents of signal
            'Let's check if the entrySig has been recorded
            If (nSig And (SIG_LONG Or SIG_PENDING_LONG)) <> 0 Then

                PureSigSign = enuSigSign.enuLong

            ElseIf (nSig And (SIG_SHORT Or SIG_PENDING_SHORT)) <> 0 Then

                PureSigSign = enuSigSign.enuShort

            Else

                'Signal has nothing
                PureSigSign = enuSigSign.enuNone

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'pure direction of the given order signal regardless of exits
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function OrderSign(ByVal nSig As Integer) As enuSigSign

        Dim sError As String = String.Empty

        ' Reads only the order-enter bits; exit, plain, pending and trading bits are ignored.
        ' Enter long wins when both order-enter bits are present.
        Try
            'to deal with exits triggered with techIndicators one can not solely rely only on contents of signal
            'Let's check if the entrySig has been recorded
            If (nSig And SIG_ORDER_ENTER_LONG) <> 0 Then

                OrderSign = enuSigSign.enuLong

            ElseIf (nSig And SIG_ORDER_ENTER_SHORT) <> 0 Then

                OrderSign = enuSigSign.enuShort

            Else

                'Signal has nothing
                OrderSign = enuSigSign.enuNone

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'SignalEnum(nSig) As enuSignals
    'Return enumerated signal on actual bar
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SignalEnum(ByVal nSig As Integer) As enuSignals

        Dim sError As String = String.Empty

        ' Priority is LONG, XLONG, SHORT, XSHORT, and both X bits map to enuSignalsExit rather
        ' than to a direction. Because XLONG is tested before SHORT, &H202 returns enuSignalsExit
        ' while &H402 returns enuSignalsShort. Pending, trading and order bits are not read.
        Try
            'to deal with exits triggered with techIndicators one can not solely rely only on contents of signal
            'Let's check if the entrySig has been recorded
            If (nSig And SIG_LONG) <> 0 Then

                SignalEnum = enuSignals.enuSignalsLong
                Exit Function

            ElseIf (nSig And SIG_XLONG) <> 0 Then

                SignalEnum = enuSignals.enuSignalsExit
                Exit Function

            ElseIf (nSig And SIG_SHORT) <> 0 Then

                SignalEnum = enuSignals.enuSignalsShort
                Exit Function

            ElseIf (nSig And SIG_XSHORT) <> 0 Then

                SignalEnum = enuSignals.enuSignalsExit
                Exit Function

            Else

                SignalEnum = enuSignals.enuSignalsNone
                Exit Function

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    Public Function OrderSignal(ByVal nSig As Integer) As enuSignals

        Dim sError As String = String.Empty

        ' Counterpart of OrderSign that returns enuSignals. Anything without an order-enter bit,
        ' including a value with only order-exit bits, yields enuSignalsNone.
        Try
            'to deal with exits triggered with techIndicators one can not solely rely only on contents of signal
            'Let's check if the entrySig has been recorded
            If (nSig And SIG_ORDER_ENTER_LONG) <> 0 Then

                OrderSignal = enuSignals.enuSignalsLong
                Exit Function

            ElseIf (nSig And SIG_ORDER_ENTER_SHORT) <> 0 Then

                OrderSignal = enuSignals.enuSignalsShort
                Exit Function

            Else

                OrderSignal = enuSignals.enuSignalsNone
                Exit Function

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Return true signal and record number from begining of nTolerance
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetSignalRecord(ByVal nEndRec As Integer, _
                                    ByVal anSig() As Integer, _
                                    ByVal nTolerance As Integer, _
                                    ByVal bStopOnExit As Boolean) As Integer

        Dim sError As String = String.Empty
        Try

            Dim i As Integer
            ' Scans backward from nEndRec down to nEndRec - nTolerance, clamped at bar 0, and
            ' returns the index of the first bar with any of LONG, SHORT, XLONG, XSHORT or RESET.
            ' Example: nEndRec 10 and nTolerance 3 inspect bars 10, 9, 8, 7. Tolerance 0 inspects
            ' only nEndRec. A negative tolerance puts the start above nEndRec, so the loop runs
            ' zero times and -1 is returned.
            Dim nSRec As Integer = nEndRec - nTolerance

            If nSRec < 0 Then

                nSRec = 0


            End If

            'Start at previous trading bar and go back day fast. No go back for last signal
            'at tolerance is -1 (real signal), skip signals in current direction
            For i = nEndRec To nSRec Step -1

                ' Because these bits are disjoint, their sum equals their Or, &H607. The If relies
                ' on a nonzero And result converting to True.
                If (anSig(i) And (SIG_LONG + SIG_SHORT + SIG_XLONG + SIG_XSHORT + SIG_RESET)) Then

                    GetSignalRecord = i 'actual signal, set the return values
                    Exit Function

                ElseIf bStopOnExit Then

                    ' With bStopOnExit, a bar that carries an exit code but none of the signal
                    ' bits ends the search with -1, even when an older signal lies inside the
                    ' tolerance. A bar carrying both is returned, since the signal test runs
                    ' first.
                    If (anSig(i) And (SIG_EXIT_MASK)) <> 0 Then

                        Exit For

                    End If

                End If

            Next

            'No enterSignal
            GetSignalRecord = -1

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Return true signal and record number from begining of nTolerance
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetSignal(ByVal nRec As Integer, _
                              ByVal anSig() As Integer, _
                              ByVal nTolerance As Integer, _
                              ByVal bStopOnExit As Boolean) As Integer

        Dim sError As String = String.Empty
        Try

            Dim i As Integer
            ' Same backward scan and stop rule as GetSignalRecord, but returns the whole signal
            ' value found, or 0 when none is found. For the same arguments the result equals anSig
            ' at the index GetSignalRecord returns, whenever that index is not -1.
            Dim nSRec As Integer = nRec - nTolerance

            If nSRec < 0 Then

                nSRec = 0

            End If

            'Start at previous trading bar and go back day fast. No go back for last signal
            'at tolerance is -1 (real signal), skip signals in current direction
            For i = nRec To nSRec Step -1

                If (anSig(i) And (SIG_LONG + SIG_SHORT + SIG_XLONG + SIG_XSHORT + SIG_RESET)) Then

                    GetSignal = anSig(i) 'actual signal, set the return values
                    Exit Function

                ElseIf bStopOnExit Then

                    If (anSig(i) And (SIG_EXIT_MASK)) <> 0 Then

                        Exit For

                    End If

                End If

            Next

            'No signal
            GetSignal = 0

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'binary search array and return index of the elements which is less than the given one
    'Output: 
    '   nStart when nValue < aValues(nStart)/ bDefaultHigh = true
    '   -1 when nValue < aValues(nStart) / bDefaultHigh = false 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function BinarySearchShort(ByVal anValues() As Integer, _
                                      ByVal nValue As Integer, _
                                      ByVal nStart As Integer, _
                                      ByVal nEnd As Integer, _
                                      ByVal bDefaultHigh As Boolean) As Integer
        Dim n As Integer
        Dim sError As String = String.Empty
        Try

            ' Recursive search over anValues(nStart..nEnd), which must be sorted ascending; an
            ' exact match returns its index. When the range becomes empty, nStart is the index of
            ' the first element greater than nValue. With bDefaultHigh that index is returned, or
            ' -1 if it lies past the array's end; otherwise nStart - 1 is returned, the last
            ' element smaller than nValue, or -1 if there is none.
            If nEnd < nStart Then

                If bDefaultHigh Then
                    ' The past-the-end test uses the full array length, so with a narrower nEnd
                    ' the index returned may lie beyond nEnd.
                    If nStart > anValues.Length - 1 Then
                        Return -1
                    Else
                        Return nStart
                    End If
                Else
                    Return nStart - 1
                End If

            End If

            ' / divides as Double and CInt rounds halves to even, so (0+3)/2 = 1.5 gives 2 and
            ' (0+1)/2 = 0.5 gives 0; the midpoint always stays inside the range. Example: {10, 20,
            ' 30} searching 25 over 0..2 visits index 1, then 2, and ends with nStart 2, returning
            ' 2 (high) or 1. Searching 35 returns -1 or 2.
            n = CInt(((nEnd + nStart) / 2))
            If nValue < anValues(n) Then

                BinarySearchShort = BinarySearchShort(anValues, nValue, nStart, n - 1, bDefaultHigh)

            ElseIf nValue > anValues(n) Then

                BinarySearchShort = BinarySearchShort(anValues, nValue, n + 1, nEnd, bDefaultHigh)

            Else
                'hit
                BinarySearchShort = n
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Return exit signal name
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SigExitName(ByVal lSig As Long) As String

        Dim sError As String = String.Empty
        Try
            ' Only the exit field is matched, as one code against the enuStops members. A code of
            ' 0 gives an empty string, which SigName uses to skip the exit part. An unlisted code
            ' builds its label from the full lSig, not the masked value, so other bits show in the
            ' number. Each label passes through TL.
            Select Case CType(lSig And SIG_EXIT_MASK, enuStops)
                Case 0
                    SigExitName = ""
                Case enuStops.enuStopReversing
                    SigExitName = TL("Reversing Signal")
                Case enuStops.enuStopSystemDefined
                    SigExitName = TL("System-Defined")
                Case enuStops.enuStopFixedLoss
                    SigExitName = TL("Fixed Loss")
                Case enuStops.enuStopLossPivot
                    SigExitName = TL("Pivot Fixed Loss")
                Case enuStops.enuStopInactivity
                    SigExitName = TL("Inactivity")
                Case enuStops.enuStopFixedProfit
                    SigExitName = TL("Fixed Profit")
                Case enuStops.enuStopProfitPivot
                    SigExitName = TL("Pivot Profit")
                Case enuStops.enuStopProfitTrail
                    SigExitName = TL("Trailing Profit")
                Case enuStops.enuStopBreakEven
                    SigExitName = TL("Breakeven")
                Case enuStops.enuStopTrailPivot
                    SigExitName = TL("Trailing Pivot")
                Case enuStops.enuStopNextPivot
                    SigExitName = TL("Next Pivot Point")
                Case enuStops.enuStopMovAvgXOver
                    SigExitName = TL("MA Crossover")
                Case enuStops.enuStop2MovAvgXOver
                    SigExitName = TL("2MA Crossover")
                Case enuStops.enuStopUserDefined
                    SigExitName = TL("User Defined")
                Case enuStops.enuStopEights
                    SigExitName = TL("Rule of Eights")
                Case enuStops.enuStopNBar
                    SigExitName = TL("N-Bars")
                Case enuStops.enuStopTimeBoundary
                    SigExitName = TL("Time Boundary")
                Case enuStops.enuStopPositionFixedLoss
                    SigExitName = TL("Position Fixed Loss")
                Case enuStops.enuStopPositionFixedProfit
                    SigExitName = TL("Position Fixed Profit")
                Case enuStops.enuStopPositionTrailing
                    SigExitName = TL("Position Fixed Trailing")
                Case enuStops.enuStopOptionExpiration
                    SigExitName = TL("Option Expiration")
                Case enuStops.enuStopOptionStrike
                    SigExitName = TL("Position Strike")
                Case enuStops.enuStopGENERATED
                    SigExitName = TL("Orders Block Generated")
                Case enuStops.enuStopTRADEPLAN
                    SigExitName = TL("Tradeplan Generated")
                Case enuStops.enuStopEndOfData
                    SigExitName = TL("In Trade")
                Case Else
                    SigExitName = TL("EXIT-" & CStr(lSig))
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Return signal order name
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SigOrderName(ByVal lSig As Long) As String

        Dim sError As String = String.Empty
        Try

            ' Masks the four order status bits and names the result only when exactly one is set.
            ' A combination such as enter long with exit long (&H50000) reaches Case Else, whose
            ' text carries the full lSig. A result of 0 returns the literal N/A, which does not go
            ' through TL.
            Select Case lSig And SIG_ORDER_MASK
                Case 0
                    SigOrderName = "N/A"
                Case SIG_ORDER_ENTER_LONG
                    SigOrderName = TL("Enter Long")
                Case SIG_ORDER_ENTER_SHORT
                    SigOrderName = TL("Enter Short")
                Case SIG_ORDER_EXIT_LONG
                    SigOrderName = TL("Exit Long")
                Case SIG_ORDER_EXIT_SHORT
                    SigOrderName = TL("Exit Short")
                Case SIG_ORDER_CANCELED
                    SigOrderName = TL("Cancelled")
                Case Else
                    SigOrderName = TL("Unknown" & ":" & CStr(lSig))
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Return signal order type name
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SigOrderTypeName(ByVal lSig As Long) As String

        Dim sError As String = String.Empty
        Try

            ' Only the type code is compared; status bits are masked away. For example, &H1010000
            ' masks to &H1000000 and gives the stop-market label. A zero code returns the literal
            ' N/A.
            Select Case lSig And SIG_ORDER_TYPE_MASK
                Case 0
                    SigOrderTypeName = "N/A"
                Case SIG_ORDER_STOPMARKET
                    SigOrderTypeName = TL("Stop Market")
                Case SIG_ORDER_STOPLIMIT
                    SigOrderTypeName = TL("Stop Limit")
                Case SIG_ORDER_MARKETONCLOSE
                    SigOrderTypeName = TL("Market Close")
                Case SIG_ORDER_MARKETONOPEN
                    SigOrderTypeName = TL("Market Open")
                Case SIG_ORDER_MARKETRANGE
                    SigOrderTypeName = TL("Market Range")
                Case SIG_ORDER_LIMITRANGE
                    SigOrderTypeName = TL("Limit Range")
                Case SIG_ORDER_TRADEPLAN
                    SigOrderTypeName = TL("Trade Plan")
                Case SIG_ORDER_ENDOFDATA
                    SigOrderTypeName = TL("End-of-data")
                Case Else
                    SigOrderTypeName = TL("Unknown" & ":" & CStr(lSig))
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Output to log file scam system parameters
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub TraceParams(ByVal sSystem As String, _
                           ByVal nNumParams As Integer, _
                           ByVal asNames() As String, _
                           ByVal afValues() As Single)

        Dim sError As String = String.Empty
        Dim n As Integer

        Try

            ' Writes a header line, then one name=value line per parameter through
            ' Trace.WriteLine; nNumParams must not exceed either array's length. Example: sSystem
            ' "Sys" with names {"Len"} and values {14} writes "Sys parameters:" and "Len=14".
            Trace.WriteLine(sSystem & " parameters:")
            For n = 0 To nNumParams - 1
                Trace.WriteLine(asNames(n) & "=" & CStr(afValues(n)))
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub

    Public Sub TraceSignals(ByVal sSymbol As String, _
                            ByVal sName As String, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal adDate() As Date, _
                            ByVal oSignals As CSignalsExBase)

        Dim sError As String = String.Empty
        Dim n As Integer

        Try

            ' CStr on the periodicity enum gives its numeric value, so the header reads as
            ' name;symbol periodicity/compression followed by the count from NumberOfSignals.
            Trace.WriteLine(sName & ";" & sSymbol & " " & CStr(nPeriodicity) & "/" & CStr(nCompression) & "; NumSignals=" & CStr(oSignals.NumberOfSignals))
            Dim aSig() As Integer = oSignals.ArrSignals
            Dim aRec() As Integer = oSignals.ArrRecordNumbers
            For n = 0 To oSignals.NumberOfSignals - 1
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub

    Public Sub TraceSignals(ByVal oSignals As CVotingSignalsBase, _
                            ByVal dBTEndDate As Date, _
                            ByVal bVote As Boolean, _
                            ByVal bTracks As Boolean, _
                            ByVal bPassedOnly As Boolean, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal nStartRec As Integer, _
                            ByVal nNumRec As Integer, _
                            ByVal adDate() As Date)

        Dim sError As String = String.Empty
        Dim n, nPos, nNumSig As Integer
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
        Dim anFillSig() As Short = Nothing, anFillRec() As Short = Nothing
        Dim atPatternInfo() As TypePatternSystemInfo = Nothing
        Dim nSystemPeriodicity As enuPeriodicity, nSystemCompression As Short, lColor As Integer
        Dim bIsLong, bIsShort As Boolean
        Dim sTrack As String = Nothing
        Dim oVoteStats As TSTATS
        Dim oStats As TypeSysStats

        Try

            ' Nothing is written, not even the header line, unless bVote or bTracks is set.
            If Not (bVote Or bTracks) Then
                Exit Sub
            End If

            Trace.WriteLine("SIGNALS for: " & oSignals.Symbol & " " & CStr(nPeriodicity) & "/" & CStr(nCompression) & ", StartRec=" & CStr(nStartRec) & ", NumRec=" & CStr(nNumRec))

            If bVote Then

                ' With bVote set, oSignals must actually be a CVoteLineBase, or CType raises an
                ' InvalidCastException. The statistics are fetched before the signals so their
                ' totals can go into the vote-line header.
                CType(oSignals, CVoteLineBase).VotedStatistics(nPeriodicity, nCompression, oVoteStats)

                nNumSig = CType(oSignals, CVoteLineBase).VotedSignals(nPeriodicity, nCompression, anRec, anSig, atPatternInfo, anFillSig, anFillRec)

                Trace.WriteLine("Vote line - " & CStr(nNumSig) & " signals, BTNL=" & CStr(oVoteStats.btnl) & ", BTNS=" & CStr(oVoteStats.btns) & ", BTAPR=" & CStr(oVoteStats.btapr))
                For n = 0 To nNumSig - 1
                Next

            End If

            If bTracks Then

                ' The upper bound of the For loop is evaluated once, when the loop starts, so
                ' NumTracks is called a single time.
                For nPos = 0 To CType(oSignals, CVotingSignalsBase).NumTracks(nPeriodicity, nCompression) - 1

                    nNumSig = CType(oSignals, CVotingSignalsBase).TrackSignals(nPeriodicity, nCompression, nPos, sTrack, bIsLong, bIsShort, nSystemPeriodicity, nSystemCompression, anRec, anSig, atPatternInfo, lColor)

                    ' Not binds tighter than Or, so the test is (Not bPassedOnly) Or bIsLong Or
                    ' bIsShort. With bPassedOnly False every track is written; otherwise only
                    ' tracks flagged long or short by TrackSignals are written, and only those
                    ' fetch statistics.
                    If Not bPassedOnly Or bIsLong Or bIsShort Then
                        oSignals.TrackStatistics(nPeriodicity, nCompression, nPos, dBTEndDate, oStats)

                        Trace.WriteLine(sTrack & " - " & CStr(nNumSig) & " signals, BTNL=" & CStr(oStats.nl) & ", BTNS=" & CStr(oStats.ns) & ", BTAPR=" & CStr(oStats.fAPR))
                        For n = 0 To nNumSig - 1
                        Next

                    End If
                Next

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Convert signal mask into string of full signal components
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SigMaskToString(ByVal nSig As Integer) As String

        Dim sError As String = String.Empty
        Dim sName As String
        Try

            ' Appends one comma-terminated part per group present, in the fixed order LONG, SHORT,
            ' XLONG, XSHORT, exit name, order, and keeps the trailing comma. Each If relies on a
            ' nonzero And result converting to True. Pending, trading, reset and enter bits are
            ' not listed.
            sName = ""
            If (nSig And SIG_LONG) Then

                sName = sName & "LONG,"

            End If

            If (nSig And SIG_SHORT) Then

                sName = sName & "SHORT,"

            End If

            If (nSig And SIG_XLONG) Then

                sName = sName & "XLONG,"

            End If

            If (nSig And SIG_XSHORT) Then

                sName = sName & "XSHORT,"

            End If

            If (nSig And SIG_EXIT_MASK) Then

                sName = sName & "EXIT: " & SigExitName(nSig) & ","

            End If

            ' The order part is added when either status or type bits exist, so one half can be
            ' N/A. For example, &H10001 gives LONG, followed by ORDER: with the enter-long label,
            ' a semicolon and N/A.
            If (nSig And (SIG_ORDER_MASK Or SIG_ORDER_TYPE_MASK)) Then

                sName = sName & "ORDER: " & SigOrderName(nSig) & ";" & SigOrderTypeName(nSig) & ","

            End If

            ' A value with none of the listed groups, including 0, returns N/A instead of an empty
            ' string.
            If sName.Length = 0 Then

                sName = "N/A"  'no signals on this bar

            End If

            SigMaskToString = sName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    Public Function SigName(ByVal lSig As Integer, ByVal bIncludeExitName As Boolean) As String

        Dim sError As String = String.Empty
        Dim sName As String = ""
        Dim sExit As String = ""
        Try

            ' Builds space-terminated abbreviations in a fixed order: the long group, the short
            ' group, then RESET, ENTER, CANCEL, the order exits and the optional exit name. Each
            ' single-bit flag is a plain bit test, and a value with none of them returns an empty
            ' string. Example: &H4001 gives "LONG TL ".
            If (lSig And SIG_LONG) = SIG_LONG Then

                sName = sName & "LONG "

            End If

            If (lSig And SIG_XLONG) = SIG_XLONG Then

                sName = sName & "XL "

            End If

            If (lSig And SIG_PENDING_LONG) = SIG_PENDING_LONG Then

                sName = sName & "PL "

            End If

            If (lSig And SIG_TRADING_LONG) = SIG_TRADING_LONG Then

                sName = sName & "TL "

            End If

            If (lSig And SIG_ORDER_ENTER_LONG) = SIG_ORDER_ENTER_LONG Then

                sName = sName & "OL "

            End If

            ' The cloaked tests compare the whole exit field, so &HA0 prints CLOAKED-LONG, but
            ' &HA0 combined with another exit-field bit, such as &HE0, does not.
            If (lSig And SIG_EXIT_MASK) = SIG_CLOAKED_LONG Then

                sName = sName & "CLOAKED-LONG "

            End If

            If (lSig And SIG_SHORT) = SIG_SHORT Then

                sName = sName & "SHORT "

            End If

            If (lSig And SIG_XSHORT) = SIG_XSHORT Then

                sName = sName & "XS "

            End If

            If (lSig And SIG_PENDING_SHORT) = SIG_PENDING_SHORT Then

                sName = sName & "PS "

            End If

            If (lSig And SIG_TRADING_SHORT) = SIG_TRADING_SHORT Then

                sName = sName & "TS "

            End If

            If (lSig And SIG_ORDER_ENTER_SHORT) = SIG_ORDER_ENTER_SHORT Then

                sName = sName & "OS "

            End If

            If (lSig And SIG_EXIT_MASK) = SIG_CLOAKED_SHORT Then

                sName = sName & "CLOAKED-SHORT "

            End If

            If (lSig And SIG_RESET) = SIG_RESET Then

                sName = sName & "RESET "

            End If

            ' Because SIG_ENTER equals SIG_NONETRIGGERED, ENTER also appears for a bare
            ' none-triggered value of 8.
            If (lSig And SIG_ENTER) = SIG_ENTER Then

                sName = sName & "ENTER "

            End If

            If (lSig And SIG_ORDER_CANCELED) = SIG_ORDER_CANCELED Then

                sName = sName & "CANCEL "

            End If

            If (lSig And SIG_ORDER_EXIT_LONG) = SIG_ORDER_EXIT_LONG Then

                sName = sName & "OX-L "

            End If

            If (lSig And SIG_ORDER_EXIT_SHORT) = SIG_ORDER_EXIT_SHORT Then

                sName = sName & "OX-S "

            End If

            If bIncludeExitName Then

                ' SigExitName returns an empty string for exit code 0, so the exit name is
                ' appended only when the exit field holds a code.
                sExit = SigExitName(lSig)
                If sExit <> "" Then

                    sName = sName & sExit & " "

                End If

            End If

            SigName = sName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    ''' <summary>
    ''' Reduces a 16-bit signal to one ID code by first match. The exact none-triggered value gives
    ''' ID_DASH; then come LONG, SHORT, trading long, trading short, XLONG or cloaked long, XSHORT
    ''' or cloaked short, and finally any other exit code as ID_EXIT. Nothing matching leaves
    ''' ID_NOSIG. Order bits cannot occur in a Short, and pending bits are not tested.
    ''' </summary>
    Public Function MaskSignal(ByVal nSig As Short) As Short

        Dim sError As String = String.Empty
        ' Mask signal for portfolio in quick-access array dimmed as Int16
        Dim bExit As Boolean
        Dim bXExit As Boolean
        Try
            'initialize signals to nosignal 
            MaskSignal = ID_NOSIG

            If nSig = SIG_NONETRIGGERED Then 'No signal

                MaskSignal = ID_DASH

                Exit Function

            End If

            If (nSig And SIG_LONG) = SIG_LONG Then

                MaskSignal = ID_LONG

                Exit Function

            ElseIf (nSig And SIG_SHORT) = SIG_SHORT Then

                MaskSignal = ID_SHORT

                Exit Function

            End If

            ' Example: SIG_nTRADINGSHORTSHORT (-32766, &H8002) has SHORT set and returns ID_SHORT
            ' before this test is reached, while SIG_nTRADINGSHORT (-32768) reaches it. Sign
            ' extension keeps the &H8000 bit, so that value returns ID_IN_SHORT.
            If (nSig And SIG_TRADING_LONG) = SIG_TRADING_LONG Then

                MaskSignal = ID_IN_LONG

                Exit Function

            ElseIf (nSig And SIG_TRADING_SHORT) = SIG_TRADING_SHORT Then

                MaskSignal = ID_IN_SHORT

                Exit Function

            End If

            ' Cloaked codes are matched by equality on the whole exit field and then count the
            ' same as the X bits of their side.
            bExit = ((nSig And SIG_EXIT_MASK) = SIG_CLOAKED_LONG)
            bXExit = ((nSig And SIG_EXIT_MASK) = SIG_CLOAKED_SHORT)

            If (nSig And SIG_XLONG) = SIG_XLONG Or bExit Then

                MaskSignal = ID_XLONG

                Exit Function

            ElseIf (nSig And SIG_XSHORT) = SIG_XSHORT Or bXExit Then

                MaskSignal = ID_XSHORT

                Exit Function

            End If

            ' The all-ones exit field &H1F0 is excluded, so such a value stays ID_NOSIG, while a
            ' code like &H30 returns ID_EXIT.
            If (nSig And SIG_EXIT_MASK) <> 0 And Not ((nSig And SIG_EXIT_MASK) = SIG_EXIT_MASK) Then

                MaskSignal = ID_EXIT

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function
    ''' <summary>
    ''' Integer version with a different priority. After the exact none-triggered value, pending
    ''' long and short come first (ID_ENTER_LONG, ID_ENTER_SHORT). Then long or order-enter long
    ''' counts only while the exit field is 0, and short likewise, followed by trading, X bits and
    ''' any other exit code. Cloaked codes get no special mapping here and come out as ID_EXIT.
    ''' </summary>
    Public Function MaskSignal(ByVal nSig As Integer, _
                                ByVal nDaysInSig As Integer) As Integer

        Dim sError As String = String.Empty
        Try
            'initialize signals to nosignal 
            MaskSignal = ID_NOSIG

            If nSig = SIG_NONETRIGGERED Then

                MaskSignal = ID_DASH

            ElseIf (nSig And SIG_PENDING_LONG) = SIG_PENDING_LONG Then

                ' Pending outranks everything except the dash: &H1001 (pending long plus LONG)
                ' gives ID_ENTER_LONG. By contrast, &H10000 (order enter long, exit field 0) skips
                ' both pending tests and gives ID_LONG.
                MaskSignal = ID_ENTER_LONG

            ElseIf (nSig And SIG_PENDING_SHORT) = SIG_PENDING_SHORT Then

                MaskSignal = ID_ENTER_SHORT

            ElseIf (((nSig And SIG_LONG) = SIG_LONG) Or _
                    ((nSig And SIG_ORDER_ENTER_LONG) = SIG_ORDER_ENTER_LONG)) And _
                    ((nSig And SIG_EXIT_MASK) = 0) Then

                ' Plain or order-entry long counts as ID_LONG only while the exit field equals
                ' 0. A long carrying an exit code falls through to the trading, X and
                ' exit tests below.
                MaskSignal = ID_LONG

            ElseIf (((nSig And SIG_SHORT) = SIG_SHORT Or _
                    ((nSig And SIG_ORDER_ENTER_SHORT) = SIG_ORDER_ENTER_SHORT))) And _
                    ((nSig And SIG_EXIT_MASK) = 0) Then

                MaskSignal = ID_SHORT

            ElseIf (nSig And SIG_TRADING_LONG) = SIG_TRADING_LONG Then

                ' Example: &H4011 fails the long branch because of exit code &H10 and returns
                ' ID_IN_LONG here.
                MaskSignal = ID_IN_LONG

            ElseIf (nSig And SIG_TRADING_SHORT) = SIG_TRADING_SHORT Then

                MaskSignal = ID_IN_SHORT

            ElseIf (nSig And SIG_XLONG) = SIG_XLONG Then

                MaskSignal = ID_XLONG

            ElseIf (nSig And SIG_XSHORT) = SIG_XSHORT Then

                MaskSignal = ID_XSHORT

            ElseIf (nSig And SIG_EXIT_MASK) <> 0 And Not ((nSig And SIG_EXIT_MASK) = SIG_EXIT_MASK) Then

                'pick reversing order exit
                MaskSignal = ID_EXIT

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    Public Function MaskSignalName(ByVal nSig As Integer) As String

        Dim sError As String = String.Empty
        Try

            ' No Signal is the preset label, returned for ID_NOSIG and for any value outside the
            ' ID codes. These labels are literal strings and do not pass through TL, unlike the
            ' other name functions.
            MaskSignalName = "No Signal"
            If nSig = ID_DASH Then

                MaskSignalName = "Dash"

            ElseIf nSig = ID_LONG Then

                MaskSignalName = "Long"

            ElseIf nSig = ID_SHORT Then

                MaskSignalName = "Short"

            ElseIf nSig = ID_IN_LONG Then

                MaskSignalName = "InLong"

            ElseIf nSig = ID_IN_SHORT Then

                MaskSignalName = "InShort"

            ElseIf nSig = ID_ENTER_LONG Then

                MaskSignalName = "Penging Long"

            ElseIf nSig = ID_ENTER_SHORT Then

                MaskSignalName = "Penging Short"

            ElseIf nSig = ID_XLONG Then

                MaskSignalName = "Re-enforced Long"

            ElseIf nSig = ID_XSHORT Then

                MaskSignalName = "Re-enforced Short"

            ElseIf nSig = ID_EXIT Then

                MaskSignalName = "Exit"

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    ''' <summary>
    ''' Off the last bar the answer is simply SignalEnum's. On the last bar the order of checks is:
    ''' pending direction from GetThePendingSignalType, then an exit code other than 0, all-ones or
    ''' reversing, then a single order-enter bit, and finally SignalEnum.
    ''' </summary>
    Public Function ConvertSignalToSignalEnum(ByVal lSignal As Integer, ByVal bLastbar As Boolean) As enuSignals

        Dim sError As String = String.Empty
        Try
            Dim nPendingSig As Integer

            'xfrom full signal to OST enuSig
            If bLastbar Then

                ' GetThePendingSignalType also reports a plain LONG or SHORT bit when the matching
                ' order-enter bit is absent, so a last-bar &H1 becomes enuSignalsPendingLong. By
                ' contrast, &H10001 gives 0 here, has no exit code, matches the order-enter-long
                ' test and returns enuSignalsLong.
                nPendingSig = GetThePendingSignalType(lSignal)
                If nPendingSig <> 0 Then

                    If nPendingSig > 0 Then

                        ConvertSignalToSignalEnum = enuSignals.enuSignalsPendingLong

                    Else

                        ConvertSignalToSignalEnum = enuSignals.enuSignalsPendingShort

                    End If
                    Exit Function

                ElseIf (lSignal And SIG_EXIT_MASK) <> 0 AndAlso _
                        (lSignal And SIG_EXIT_MASK) <> SIG_EXIT_MASK AndAlso _
                        (lSignal And SIG_EXIT_MASK) <> enuStops.enuStopReversing Then

                    'Reversing exit type will be traded on order
                    If (lSignal And SIG_ORDER_EXIT_MASK) = 0 Then

                        ConvertSignalToSignalEnum = enuSignals.enuSignalsPendingExit

                    Else  'order exit will be executed tomorrow

                        ConvertSignalToSignalEnum = enuSignals.enuSignalsExit

                    End If

                ElseIf (lSignal And SIG_ORDER_ENTER_MASK) = SIG_ORDER_ENTER_LONG Then
                    ' Comparing with the whole enter mask means exactly one side is set. With both
                    ' bits (&H30000), neither test matches and SignalEnum decides.
                    ConvertSignalToSignalEnum = enuSignals.enuSignalsLong

                ElseIf (lSignal And SIG_ORDER_ENTER_MASK) = SIG_ORDER_ENTER_SHORT Then
                    ConvertSignalToSignalEnum = enuSignals.enuSignalsShort

                Else
                    ConvertSignalToSignalEnum = SignalEnum(lSignal)
                End If

            Else

                ConvertSignalToSignalEnum = SignalEnum(lSignal)

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    Public Function GetThePendingSignalType(ByVal lSig As Integer) As Integer

        Dim sError As String = String.Empty
        Try

            ' Returns 1, -1 or 0, with the long side tested first. A side counts when its pending
            ' bit is set, or when its plain bit is set without its order-enter bit. Examples: &H2
            ' gives -1, &H20002 gives 0, and &H1002 gives 1, because the pending long bit wins
            ' over SHORT.
            If ((lSig And SIG_PENDING_LONG) <> 0) Or ((lSig And SIG_LONG) <> 0 And (lSig And SIG_ORDER_ENTER_LONG) = 0) Then

                GetThePendingSignalType = 1                        'Long 

            ElseIf ((lSig And SIG_PENDING_SHORT) <> 0) Or ((lSig And SIG_SHORT) <> 0 And (lSig And SIG_ORDER_ENTER_SHORT) = 0) Then

                GetThePendingSignalType = -1                       'Short 

            Else

                GetThePendingSignalType = 0                       'NONE

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    Public Sub DumpSignals(ByRef anSig() As Short, ByVal nNumRec As Short, ByVal sPath As String)

        Dim n, nChan As Integer
        Dim sError As String = String.Empty
        Try

            ' FreeFile supplies an unused channel, and OpenMode.Output replaces any existing file
            ' at sPath. The loop writes the first nNumRec entries, so anSig must hold at least
            ' that many.
            nChan = FreeFile()
            FileOpen(nChan, sPath, OpenMode.Output)

            For n = 0 To nNumRec - 1

                ' Each line is a zero-padded index and the hex value. Hex of a Short yields its
                ' 16-bit pattern, so index 7 holding -32766 writes "007: 8002"; indices of 1000 or
                ' more print with more digits.
                PrintLine(nChan, Format(n, "000") & ": " & Hex(anSig(n)))

            Next

            FileClose(nChan)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub
End Module
