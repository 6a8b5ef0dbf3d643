''' <summary>
''' Packs fields into bytes most significant bit first. mlBits holds the mnCurBit bits not yet
''' written. After HasError is set, every call does nothing until the next Open resets the flag.
''' </summary>
Public Class CBitEncoder
    'Open and close the encoder functions
    'Encode and Decode functions

    Private moStream As IO.MemoryStream
    Private moWrite As IO.BinaryWriter
    Private moRead As IO.BinaryReader
    Private mnCurBit As Integer
    Private mlBits As Long
    Private mbHasError As Boolean

    Public ReadOnly Property HasError() As Boolean
        Get
            Return mbHasError
        End Get
    End Property
    ''' <summary>
    ''' Start a binary stream
    ''' </summary>
    ''' <param name="nMaxSize"></param>
    ''' <remarks></remarks>
    Public Sub OpenBitEncoder(ByVal nMaxSize As Integer)
        ' Reset the pending bits so nothing left from an earlier session reaches the new stream.
        mlBits = 0
        mnCurBit = 0
        mbHasError = False
        Try
            moStream = New IO.MemoryStream(nMaxSize)
            moWrite = New IO.BinaryWriter(moStream)
        Catch ex As Exception
            moWrite.Close()
            mbHasError = True
        End Try
    End Sub
    ''' <summary>
    ''' Stop a binary stream
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CloseBitEncoder() As Byte()
        Dim byBuff() As Byte = Nothing

        ' After an error the caller gets Nothing, never a partly written buffer.
        If mbHasError = True Then
            Return Nothing
        End If
        Debug.Assert(mnCurBit < 8, "Internal error.  There is an unwriten byte left at the close")
        ' Pads the last partial byte with zero bits, so the output is always a whole number of
        ' bytes.
        If WriteRemainingBits(mnCurBit, mlBits, moWrite, mbHasError) = True Then
            Return Nothing
        End If
        Try
            ' The stream grows past nMaxSize if needed, since that value is only the starting
            ' capacity. ToArray returns just the bytes written.
            byBuff = moStream.ToArray()
        Catch ex As Exception
            mbHasError = True
        Finally
            moWrite.Close()
        End Try
        Return byBuff

    End Function
    ''' <summary>
    ''' Encode a value to write
    ''' </summary>
    ''' <param name="nNumBits"></param>
    ''' <param name="nInt"></param>
    ''' <remarks></remarks>
    Public Sub Encode(ByVal nNumBits As Integer, ByVal nInt As Integer)
        Dim lMaxVal As Long


        ' The largest value that fits, e.g. 3 bits gives 7.
        lMaxVal = (1L << nNumBits) - 1

        If mbHasError = True Then
        Else
            Debug.Assert(nInt >= 0, "Negative number bit encoding is not currently implemented")
            Debug.Assert(nNumBits <= 32, "Only 32 bits may be encoded at a time.")
            If nInt > lMaxVal Then
                Debug.Assert(1 = 0, "Value to be encoded does not fit in the specified number of bits")
                mbHasError = True
            End If
            ' Appends the new field below the pending bits. For example, pending 101 plus 4-bit
            ' value 6 gives 1010110, which is 7 bits.
            mlBits = mlBits << nNumBits
            mlBits += nInt
            mnCurBit += nNumBits
            ' Writes every complete byte, so fewer than 8 bits stay pending.
            DumpBytes(mnCurBit, mlBits, moWrite, mbHasError)
        End If
    End Sub
    ''' <summary>
    ''' Encode a Boolean to write
    ''' </summary>
    ''' <param name="bBool"></param>
    ''' <remarks></remarks>
    Public Sub Encode(ByVal nNumBits As Integer, ByVal bBool As Boolean)

        If mbHasError = True Then
        Else
            Debug.Assert(nNumBits = 1, "Booleans should be coded in only one bit.")
            mlBits = mlBits << nNumBits
            mlBits += CInt(IIf(bBool = True, 1, 0))
            mnCurBit += nNumBits

            DumpBytes(mnCurBit, mlBits, moWrite, mbHasError)
        End If
    End Sub
    ''' <summary>
    ''' Encode all other data types
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <remarks></remarks>
    Public Sub Encode(ByVal oValue As Object)
        ' Whole values always start on a byte boundary. Pending bits are padded out first, and
        ' Decode(Type) drops its partial bits to match. Reads must follow the same order of calls
        ' as the writes.
        If mbHasError = True Then
            Exit Sub
        ElseIf WriteRemainingBits(mnCurBit, mlBits, moWrite, mbHasError) = True Then
            Exit Sub
        End If
        Try
            ' A Nothing value throws here, and the Catch turns that into the error flag.
            Select Case Type.GetTypeCode(oValue.GetType())
                Case TypeCode.Boolean
                    moWrite.Write(CBool(oValue))
                Case TypeCode.Int32
                    moWrite.Write(CInt(oValue))
                Case TypeCode.Single
                    moWrite.Write(CSng(oValue))
                Case Else
                    Debug.Assert(1 = 0, "Data type has not been implemented yet.")
                    ' The raised error is caught just below and sets HasError.
                    Err.Raise(vbObjectError + 514, "BitEncoder", "Data type has not been implemented yet.")  'ERR.raise(This fails the program gracefully
            End Select
        Catch ex As Exception
            moWrite.Close()
            mbHasError = True
        End Try
    End Sub
    ''' <summary>
    ''' Start the decoding
    ''' </summary>
    ''' <param name="aByte">Bit array to decode from</param>
    ''' <remarks></remarks>
    Public Sub OpenBitDecoder(ByVal aByte() As Byte)
        ' Clears bits left over from an earlier decode.
        mlBits = 0
        mnCurBit = 0
        mbHasError = False
        Try
            moStream = New IO.MemoryStream(aByte)
            moRead = New IO.BinaryReader(moStream)
        Catch ex As Exception
            moRead.Close()
            mbHasError = True
        End Try
    End Sub
    ''' <summary>
    ''' End the decoding
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseBitDecoder()
        ' The error paths that set the flag have already closed the reader.
        If mbHasError = True Then


        Else
            moRead.Close()
        End If
    End Sub
    ''' <summary>
    ''' Decode an int to read
    ''' </summary>
    ''' <param name="nNumBits"></param>
    ''' <param name="oType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Decode(ByVal nNumBits As Integer, ByVal oType As Type) As Object
        Dim lMask As Long
        Dim nBitsLeft As Integer

        If mbHasError = True Then
            Return Nothing
        End If
        ' Reads whole bytes until enough bits are buffered. Running out of input sets the error
        ' and returns Nothing.
        While mnCurBit < nNumBits
            mlBits <<= 8
            mnCurBit += 8
            Try
                mlBits += moRead.ReadByte()
            Catch ex As Exception
                moRead.Close()
                mbHasError = True
                Return (Nothing)
            End Try
        End While

        ' Takes the top nNumBits and keeps the rest. For example, 8 bits buffered and 3 requested
        ' leaves 5 pending.
        nBitsLeft = mnCurBit - nNumBits
        lMask = mlBits >> nBitsLeft
        mlBits = mlBits And ((1 << nBitsLeft) - 1)
        mnCurBit = nBitsLeft

        Select Case Type.GetTypeCode(oType)
            Case TypeCode.Boolean
                ' Any nonzero field decodes as True.
                Return IIf(lMask = 0, False, True)
            Case TypeCode.Int32
                Return CInt(lMask)

            Case Else
                Debug.Assert(1 = 0, "Data type has not been implemented yet.")
                Return lMask
        End Select
    End Function
    ''' <summary>
    ''' Decodes everything besides ints
    ''' </summary>
    ''' <param name="oType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Decode(ByVal oType As Type) As Object
        If mbHasError = True Then
            Return Nothing
        End If
        ' Drops unread bits to match the padding the encoder added before whole values.
        mnCurBit = 0
        mlBits = 0
        Try
            Select Case Type.GetTypeCode(oType)
                Case TypeCode.Boolean
                    Return moRead.ReadBoolean()
                Case TypeCode.Int32
                    Return CInt(moRead.ReadInt32)
                Case TypeCode.Single
                    Return CSng(moRead.ReadSingle)
                Case Else
                    Debug.Assert(1 = 0, "Data type has not been implemented yet.")
                    Err.Raise(vbObjectError + 514, "BitEncoder", "Data type has not been implemented.")  'ERR.raise(This fails the program gracefully
                    Return Nothing
            End Select
        Catch ex As Exception
            moRead.Close()
            mbHasError = True
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Flush bytes out of the queue
    ''' </summary>
    ''' <param name="nCurBit">Current bit to write</param>
    ''' <param name="lBits">The bits to write</param>
    ''' <param name="oWrite">The stream to write to</param>
    ''' <param name="bHasError">Error flag to pass</param>
    ''' <remarks></remarks>
    Private Shared Sub DumpBytes(ByRef nCurBit As Integer, ByRef lBits As Long, ByRef oWrite As IO.BinaryWriter, ByRef bHasError As Boolean)
        Dim nRemBit As Integer

        ' Example: 13 pending bits writes the top 8 and keeps the low 5.
        If nCurBit >= 8 Then
            nRemBit = nCurBit Mod 8
            If WriteBytes(nCurBit, lBits >> nRemBit, oWrite, bHasError) = True Then
                Exit Sub
            End If
            lBits = lBits And ((1 << nRemBit) - 1)
            nCurBit = nRemBit
        End If
    End Sub
    ''' <summary>
    ''' Write out a whole set of bytes
    ''' </summary>
    ''' <param name="nCurBit">Current bit to write</param>
    ''' <param name="lBits">Bits to write</param>
    ''' <param name="oWrite">Stream to write to</param>
    ''' <param name="bHasError">Error to pass</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function WriteBytes(ByVal nCurBit As Integer, ByVal lBits As Long, ByRef oWrite As IO.BinaryWriter, ByRef bHasError As Boolean) As Boolean
        If bHasError = True Then
            Return True
        ElseIf nCurBit - 8 >= 8 Then
            If WriteBytes(nCurBit - 8, lBits >> 8, oWrite, bHasError) = True Then
                Return True
            End If
        End If
        Try
            ' Masking to the low byte keeps CType from overflowing.
            oWrite.Write(CType(lBits And 255, Byte))
        Catch ex As Exception
            oWrite.Close()
            bHasError = True
            Return True
        End Try
        Return False
    End Function
    ''' <summary>
    ''' This is to fill the unused byte with 0 bits.
    ''' </summary>
    ''' <param name="nCurBit">Current bit to write</param>
    ''' <param name="lBits">Bits to write</param>
    ''' <param name="oWrite">Stream to write to</param>
    ''' <param name="bHasError">Error flag to pass</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function WriteRemainingBits(ByRef nCurBit As Integer, ByRef lBits As Long, ByRef oWrite As IO.BinaryWriter, ByRef bHasError As Boolean) As Boolean
        ' Shifts the pending bits to the top of a byte. For example, 101 becomes 10100000.
        If nCurBit > 0 Then
            lBits = lBits << (8 - nCurBit)
            If WriteBytes(8, lBits, oWrite, bHasError) = True Then
                Return True
            End If
        End If

        ' Returns True only on a write failure. Otherwise the function ends and returns the
        ' default False.
        nCurBit = 0
        lBits = 0
    End Function


End Class
