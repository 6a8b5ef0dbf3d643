''' <summary>
''' Keeps parallel-line settings, including the distance between the lines, and streams them after
''' the line base fields. The layout is periodicity byte, real line, tag, zone, compression,
''' exchange, distance (Single) and the timeframes flag. FromBinary and ToBinary must stay in step.
''' </summary>
Friend Class CDrawSettingsParallelLines
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend fDistance As Single
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeParallelLines
        Me.mnVersion = VERSION_1
        Me.lTag = -1
        Me.bShowAcrossTimeframes = True
        ' The exchange text is initialized because ToBinary writes it without a null fallback.
        Me.sTPExchange = ""
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        ' The distance sits between the exchange string and the flag. Any field added here must be
        ' added at the same point in ToBinary.
        Me.fDistance = oReader.ReadSingle()
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(Me.nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(Me.fDistance)
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeParallelLines
    End Function

End Class
