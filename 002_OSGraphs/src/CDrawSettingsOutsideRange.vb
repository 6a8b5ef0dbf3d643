''' <summary>
''' Keeps an outside-range drawing and streams it after the plain settings base. Because it does not
''' inherit the line base, it stores its own color, style and width. It also keeps two date and
''' price anchor points and a second pair of prices. The field order differs from the line records:
''' compression and exchange come right after the periodicity byte, before the real line and zone.
''' Both methods must keep that order.
''' </summary>
Friend Class CDrawSettingsOutsideRange
    Inherits EldeLin.CDrawSettingsBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend nRealLine As Byte
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend lTag As Integer
    ''' <summary>
    ''' These three fields hold the drawing's own line appearance. The constructor sets solid style
    ''' and width 1.
    ''' </summary>
    Friend nColor As Integer
    Friend nStyle As EldeLin.enuLineStyle
    Friend nWidth As Short
    Friend dX1 As Date
    Friend fY1 As Single
    Friend dX2 As Date
    Friend fY2 As Single
    Friend fYR1 As Single
    Friend fYR2 As Single
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeOutsideRange
        Me.lTag = -1
        Me.mnVersion = VERSION_1
        Me.nWidth = 1
        Me.nStyle = enuLineStyle.enuLineStyleSolid
        Me.sTPExchange = ""
        Me.bShowAcrossTimeframes = True
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        ' Periodicity is one byte. Compression (Int16) and the exchange string follow it directly.
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.nRealLine = oReader.ReadByte()
        Me.nChartZone = oReader.ReadInt32()
        Me.lTag = oReader.ReadInt32()
        Me.nColor = oReader.ReadInt32()
        Me.nStyle = oReader.ReadInt32()
        Me.nWidth = oReader.ReadInt16()
        ' Both dates are read before any price, so the stream order is X1, X2, Y1, Y2, YR1, YR2,
        ' not point by point.
        Me.dX1 = Date.FromOADate(oReader.ReadDouble)
        Me.dX2 = Date.FromOADate(oReader.ReadDouble)
        Me.fY1 = oReader.ReadSingle
        Me.fY2 = oReader.ReadSingle
        Me.fYR1 = oReader.ReadSingle
        Me.fYR2 = oReader.ReadSingle
        ' The flag is stored as Int16. ToBinary writes CShort(True), which is -1, and any nonzero
        ' value reads back as True.
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nCompression)
        oWriter.Write(Me.sTPExchange)
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nColor)
        oWriter.Write(Me.nStyle)
        oWriter.Write(nWidth)
        oWriter.Write(Me.dX1.ToOADate)
        oWriter.Write(Me.dX2.ToOADate)
        oWriter.Write(Me.fY1)
        oWriter.Write(Me.fY2)
        oWriter.Write(Me.fYR1)
        oWriter.Write(Me.fYR2)
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeOutsideRange
    End Function

End Class
