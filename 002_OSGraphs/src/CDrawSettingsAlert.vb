''' <summary>
''' Keeps the settings of an alert drawing and writes them to, or reads them from, a binary stream
''' after the fields that the line base class handles. FromBinary and ToBinary must stay exact
''' mirrors. The order is the base data, periodicity as one byte, the real line byte, the tag, the
''' enabled flag, chart zone, compression, exchange text and the across-timeframes flag.
''' CheckGraphType accepts only the alert graph type that the constructor assigns.
''' </summary>
Friend Class CDrawSettingsAlert
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend bEnabled As Boolean
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeAlert
        Me.lTag = -1
        Me.mnVersion = VERSION_1
        ' The exchange text starts empty because ToBinary passes it straight to
        ' BinaryWriter.Write(String), which throws on Nothing.
        Me.sTPExchange = ""
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        ' Flags are stored as Int16. ToBinary writes CShort(True), which is -1, and any nonzero
        ' value reads back as True, so -1 comes back as True.
        Me.bEnabled = (oReader.ReadInt16 <> 0)
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(CShort(Me.bEnabled))
        oWriter.Write(Me.nChartZone)
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeAlert
    End Function

End Class
