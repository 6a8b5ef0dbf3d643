''' <summary>
''' Keeps cycle-line drawing settings and round-trips them through a binary stream after the line
''' base fields. The layout is periodicity byte, real line, tag, chart zone, compression, exchange
''' and the across-timeframes flag. Any change to one method must be made in the same place in the
''' other.
''' </summary>
Friend Class CDrawSettingsCycleLines
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeCycleLines
        Me.mnVersion = 1
        Me.lTag = -1
        ' Set so that ToBinary, which writes this string without a null check, always has a value.
        Me.sTPExchange = ""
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
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        ' The flag goes out as Int16, so True becomes -1. On reading, any nonzero value restores
        ' True.
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeCycleLines
    End Function

End Class
