' Holds a regression channel's settings on top of the base line settings, including whether the
' channel extends left or right. The constructor fixes the graph type and current version.
' ToBinary and FromBinary write and read the derived fields in the same order, right after the
' base fields.
Imports EldeLin
Imports System.IO

Friend Class CDrawSettingsRegressionChannel : Inherits CDrawSettingsLineBase
    Private Const VERSION_1 As Int16 = 1 ' original
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend bExtendLeft As Boolean
    Friend bExtendRight As Boolean
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeRegressionChannel
        Me.mnVersion = CURRENT_VERSION
        Me.bShowAcrossTimeframes = True
        Me.lTag = -1  'defaults to null
        ' ToBinary writes sTPExchange without a Nothing check, and BinaryWriter.Write(String)
        ' throws on Nothing, so this empty default keeps a fresh instance writable.
        Me.sTPExchange = ""
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)

        nRealLine = oReader.ReadByte
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
        ' The extend flags use BinaryWriter's one-byte Boolean, unlike the two-byte Int16 used for
        ' bShowAcrossTimeframes, so reader and writer must keep these widths matched.
        bExtendLeft = oReader.ReadBoolean
        bExtendRight = oReader.ReadBoolean
        bShowAcrossTimeframes = CBool(oReader.ReadInt16)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(bExtendLeft)
        oWriter.Write(bExtendRight)
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeRegressionChannel
    End Function
End Class
