''' <summary>
''' Turns drawing settings into a byte array and back through a BinaryWriter or BinaryReader over a
''' memory stream. WriteToBinary and LoadFromBinary own the streams and leave the layout to the
''' overridable ToBinary and FromBinary. A subclass calls the base method first, then writes or
''' reads its own fields in the same order. The base header is seven bytes: an Int32, the graph type
''' byte and the Int16 version.
''' </summary>
Public MustInherit Class CDrawSettingsBase
    ' Properties
    Protected mnVersion As Short
    Protected mnGraphType As enuGraphType = enuGraphType.enuGraphTypeOther

    ' Public Methods
    Public Function WriteToBinary() As Byte()
        Dim oMemoryStream As New System.IO.MemoryStream
        Dim oBWriter As New System.IO.BinaryWriter(oMemoryStream)
        Try
            ToBinary(oBWriter)
            ' The array is sized to the stream length, so it holds exactly the bytes ToBinary
            ' wrote.
            Dim anSettings(CInt(oMemoryStream.Length - 1)) As Byte
            oMemoryStream.ToArray.CopyTo(anSettings, 0)
            Return anSettings
        Finally
            oBWriter.Close()
        End Try
    End Function

    Public Function LoadFromBinary(ByVal abyData() As Byte) As Boolean
        ' Returns False only for a null array; data shorter than the layout makes the reader
        ' throw, and that exception leaves this method.
        If abyData Is Nothing Then Return False
        Dim oMemoryStream As New System.IO.MemoryStream(abyData)
        Dim oBReader As New System.IO.BinaryReader(oMemoryStream)
        Try
            FromBinary(oBReader)
            Return True
        Finally
            oBReader.Close()
        End Try
    End Function

    ' Public Properties
    Public Property GraphType() As enuGraphType
        Get
            Return mnGraphType
        End Get
        Set(ByVal nNewValue As enuGraphType)
            mnGraphType = nNewValue
        End Set
    End Property

    ' Protected Methods
    Protected MustOverride Function CheckGraphType() As Boolean
    Protected Function ByteToPeriodicity(ByVal bPeriodicity As Byte) As enuPeriodicity
        If bPeriodicity < 128 Then
            Return CType(bPeriodicity, enuPeriodicity)
        Else
            ' Inverse of PeriodicityToByte: a negative value is stored as 255 plus the value, so
            ' -1 is written as 254 and 254 reads back as -1.
            Return CType(bPeriodicity - 255, enuPeriodicity)
        End If
    End Function

    Protected Function PeriodicityToByte(ByVal nPeriodicity As enuPeriodicity) As Byte
        If nPeriodicity >= 0 Then
            Return CByte(nPeriodicity)
        Else
            Return CByte(255 + nPeriodicity)
        End If
    End Function

    ' Public Constructor
    Public Sub New()

    End Sub

    ' Protected Methods
    Protected Overridable Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        oWriter.Write(0I) ' Length - Dummy
        oWriter.Write(CType(mnGraphType, Byte)) ' GraphType
        oWriter.Write(mnVersion) ' Version
    End Sub

    Protected Overridable Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        ' Read only to keep the later fields aligned with the Int32 that ToBinary writes first.
        Dim nLength As Integer = oReader.ReadInt32
        mnGraphType = CType(oReader.ReadByte, enuGraphType)
        mnVersion = oReader.ReadInt16
    End Sub
End Class
