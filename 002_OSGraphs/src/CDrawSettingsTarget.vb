' Holds a target drawing's settings after the base line settings and writes them as 14 fixed bytes
' plus the length-prefixed exchange string. FromBinary reads them back in the same order, and
' CheckGraphType accepts only the target type.
Imports EldeLin
Imports System.IO
Public Class CDrawSettingsTarget : Inherits CDrawSettingsLineBase

    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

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
        ' The class sets no default for sTPExchange, so it may be Nothing here. The If writes an
        ' empty string in its place, since BinaryWriter.Write(String) throws on Nothing.
        oWriter.Write(If(sTPExchange, String.Empty))
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeTarget
    End Function
End Class
