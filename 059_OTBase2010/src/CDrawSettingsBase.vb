''' <summary>
''' Converts a drawing's settings to a byte array and back. The layout is a 32-bit total length, a
''' graph-type byte, then what ToBinary writes: the base's 16-bit struct length and version,
''' followed by fields that derived classes append after calling the base, having grown mnStructLen
''' to match. LoadFromBinary peeks at the stored version, checks the stored length against the size
''' expected for that version, reads the fields, then calls CheckGraphType and ConvertSettings.
''' </summary>
Public MustInherit Class CDrawSettingsBase
    Protected mnStructLen As Short
    Protected mnVersion As Short
    Protected mnGraphType As enuGraphType
    ''' <summary>
    ''' Maps an older saved version to the struct length it had; it starts empty and is read only
    ''' when stored data carries a version below mnVersion.
    ''' </summary>
    Protected mcolVersionAndLength As SortedList(Of Short, Integer)

    Protected Const LENGTH As Integer = 4

    Public Sub New()
        mcolVersionAndLength = New SortedList(Of Short, Integer)
        mnStructLen = LENGTH
        mnGraphType = enuGraphType.enuGraphTypeOther
    End Sub

    Protected MustOverride Sub ConvertSettings()
    Protected MustOverride Function CheckGraphType() As Boolean

#Region " Public functions "
    Public Function WriteToBinary() As Byte()
        Dim abyData As Byte()
        Dim nLen As Integer
        Dim oMemoryStream As IO.MemoryStream
        Dim oBinaryWriter As IO.BinaryWriter

        ' Len of an Integer is 4, so the size is 4 length bytes + 1 graph-type byte + mnStructLen;
        ' for an object whose mnStructLen is 40, as CDrawSettingsLineBase sets it, that gives 45.
        nLen = Len(nLen) + 1 + mnStructLen
        oMemoryStream = New IO.MemoryStream(nLen)
        oBinaryWriter = New IO.BinaryWriter(oMemoryStream)

        Try
            ' The header stores this computed size, not the count of bytes actually written, so
            ' mnStructLen must agree with what ToBinary emits.
            oBinaryWriter.Write(nLen)
            oBinaryWriter.Write(CByte(mnGraphType))
            ToBinary(oBinaryWriter)

            ReDim abyData(CInt(oMemoryStream.Length - 1))
            oMemoryStream.ToArray.CopyTo(abyData, 0)

            Return abyData

        Finally
            oBinaryWriter.Close()
        End Try

    End Function

    Public Function LoadFromBinary(ByVal abyData() As Byte) As Boolean
        Dim oMemoryStream As IO.MemoryStream
        Dim oBinaryReader As IO.BinaryReader
        Dim nLenRead As Integer
        Dim nLen As Integer
        Dim nVersion As Short

        nLenRead = 0
        If abyData Is Nothing Then Return False

        oMemoryStream = New IO.MemoryStream(abyData)
        oBinaryReader = New IO.BinaryReader(oMemoryStream)

        Try
            nLen = oBinaryReader.ReadInt32
            nVersion = ReadVersionOut(oBinaryReader)
            nLenRead = mnStructLen
            ' SortedList.Item throws KeyNotFoundException for an older version with no registered
            ' length; the exception leaves the method after the Finally block closes the reader.
            If nVersion < mnVersion Then nLenRead = mcolVersionAndLength.Item(nVersion)
            ' Example: a current-version line drawing needs a stored length of at least 45;
            ' anything smaller asserts in debug builds and returns False.
            If nLen < (Len(nLen) + 1 + nLenRead) Then
                Debug.Assert(False, "Corrupt saved settings")
                Return False
            End If

            mnGraphType = CType(oBinaryReader.ReadByte, enuGraphType)

            If CheckGraphType() = False Then
                Debug.Assert(False, "Corrupt saved settings")
                Return False
            End If

            FromBinary(oBinaryReader)
            ConvertSettings()
            Return True

        Finally
            oBinaryReader.Close()
        End Try
    End Function

    Private Function ReadVersionOut(ByVal oReader As IO.BinaryReader) As Short
        Dim lPos As Long
        Dim nVersion As Short

        lPos = oReader.BaseStream.Position
        ' Offset 7 skips the 4-byte length, the graph-type byte and the 2-byte struct length; data
        ' shorter than 9 bytes makes ReadInt16 throw EndOfStreamException.
        oReader.BaseStream.Seek(7, IO.SeekOrigin.Begin)
        nVersion = oReader.ReadInt16
        oReader.BaseStream.Seek(lPos, IO.SeekOrigin.Begin)

        Return nVersion
    End Function
#End Region

    Public Property GraphType() As enuGraphType
        Get
            Return mnGraphType
        End Get
        Set(ByVal nValue As enuGraphType)
            mnGraphType = nValue
        End Set
    End Property

#Region " Protected functions "

    Protected Function ByteToPeriodicity(ByVal bPeriodicity As Byte) As enuPeriodicity
        'we shouldn't save enuPeriodicity.enuPeriodAll since enuPeriodAll ranges from 128 -255.(Problem with setting drawings are already saved)
        'If enuPeriodicity.enuPeriodAll is saved then it is saved as 0 by the functions ToBinary() amd PeriodicityToByte().
        If bPeriodicity >= &H80 Then
            ' Bytes 128 to 255 decode to -127 through 0, e.g. 254 becomes -1, mirroring
            ' PeriodicityToByte.
            Return CType(bPeriodicity - 255, enuPeriodicity)
        Else
            Return CType(bPeriodicity, enuPeriodicity)
        End If

    End Function
    Protected Function PeriodicityToByte(ByVal nPeriodicity As enuPeriodicity) As Byte
        'we shouldn't save enuPeriodicity.enuPeriodAll. It is refered to as 0 in enuPeriodicity since is not defined.
        Debug.Assert(nPeriodicity <> enuPeriodicity.enuPeriodAll, "Can't save timeframe enuPeriodicity.enuPeriodAll")
        If nPeriodicity >= 0 Then
            Return CByte(nPeriodicity)
        Else
            ' Negative values map to 255 plus the value, e.g. -1 becomes 254 and -127 becomes 128;
            ' values outside -255 to 255 make CByte throw OverflowException.
            Return CByte(&HFF + (nPeriodicity))
        End If
    End Function

    Protected Overridable Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        oWriter.Write(mnStructLen)
        oWriter.Write(mnVersion)
    End Sub

    Protected Overridable Sub FromBinary(ByVal oReader As IO.BinaryReader)
        mnStructLen = oReader.ReadInt16
        mnVersion = oReader.ReadInt16
    End Sub
#End Region

End Class
