' Holds a vertical line's settings after the base line settings and serializes them in one order
' shared by ToBinary and FromBinary. The constructor sets the vertical-line type and version, and
' CheckGraphType accepts only that type.
Imports EldeLin
Imports System.IO

Friend Class CDrawSettingsVLine : Inherits CDrawSettingsLineBase
    Private Const VERSION_1 As Int16 = 1 ' original
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeVLine
        Me.mnVersion = VERSION_1
        Me.lTag = -1  'defaults to null
        Me.sTPExchange = ""
        Me.bShowAcrossTimeframes = True
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        ' The base fields are read first, so this byte is the first derived field; reordering
        ' either method against the other would misread every field after it.
        nPeriod = ByteToPeriodicity(oReader.ReadByte)

        nRealLine = oReader.ReadByte
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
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
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeVLine
    End Function
End Class
