' Stores a pitchfork drawing's three anchor points as date/price pairs, with its line look,
' periodicity, exchange and chart-zone data, and moves them to and from a binary stream. ToBinary
' and FromBinary each call the base class first, so the base fields lead the record and these
' follow in one fixed order that both methods must share.
Imports System.IO
Imports EldeLin

Public Class CDrawSettingsPitchfork : Inherits CDrawSettingsBase

    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1
#Region "Variables"

    Friend nPeriod As enuPeriodicity
    Friend nCompression As Int16

    Friend sTPExchange As String
    Friend nRealLine As Byte
    Friend nChartZone As enuPCDChartZone
    Friend lTag As Integer
    Friend dCenterX As Date
    Friend fCenterY As Single
    Friend dHighX As Date
    Friend fHighY As Single
    Friend dLowX As Date
    Friend fLowY As Single
    Friend nColor As Integer
    Friend nStyle As enuLineStyle
    Friend nWidth As Int16
    Friend bShowAcrossTimeframes As Boolean
#End Region

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
        nRealLine = oReader.ReadByte
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        lTag = oReader.ReadInt32
        ' The three dates are read before the three prices, not in the order the fields are
        ' declared. Each date is an eight-byte OLE Automation double, so the derived part is 60
        ' fixed bytes plus the length-prefixed exchange string, or 61 bytes when that string is
        ' empty.
        dCenterX = Date.FromOADate(oReader.ReadDouble)
        dHighX = Date.FromOADate(oReader.ReadDouble)
        dLowX = Date.FromOADate(oReader.ReadDouble)
        fCenterY = oReader.ReadSingle
        fHighY = oReader.ReadSingle
        fLowY = oReader.ReadSingle
        nColor = oReader.ReadInt32
        nStyle = CType(oReader.ReadInt32, enuLineStyle)
        nWidth = oReader.ReadInt16
        bShowAcrossTimeframes = CBool(oReader.ReadInt16)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nCompression)
        ' BinaryWriter.Write(String) throws on Nothing, so a missing exchange is stored as an
        ' empty string and reads back as empty rather than Nothing.
        oWriter.Write(If(sTPExchange, String.Empty))
        oWriter.Write(nRealLine)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(lTag)
        oWriter.Write(dCenterX.ToOADate)
        oWriter.Write(dHighX.ToOADate)
        oWriter.Write(dLowX.ToOADate)
        oWriter.Write(fCenterY)
        oWriter.Write(fHighY)
        oWriter.Write(fLowY)
        oWriter.Write(nColor)
        oWriter.Write(CInt(nStyle))
        oWriter.Write(nWidth)
        ' CShort(True) is -1, so the flag takes two bytes holding -1 or 0; FromBinary's CBool
        ' treats any nonzero value as True.
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypePitchfork
    End Function
End Class
