''' <summary>
''' Keeps an arrow drawing's settings and serializes them after the line base fields. The record has
''' no enabled flag, so it runs periodicity byte, real line, tag, chart zone, compression, exchange
''' and the across-timeframes flag. FromBinary and ToBinary must keep that order identical, or every
''' later field is read from the wrong bytes.
''' </summary>
Friend Class CDrawSettingsArrow
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nCompression As Short
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeArrow
        Me.mnVersion = 1
        Me.lTag = -1
        Me.sTPExchange = ""
        ' New arrows show across timeframes until a stream that holds a zero flag is loaded.
        Me.bShowAcrossTimeframes = True
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        ' CShort turns True into -1 and False into 0; FromBinary treats any nonzero Int16 as True.
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeArrow
    End Function

End Class
