' Holds the settings of the Tirone levels drawing after the base line settings: periodicity,
' real-line byte, tag, chart zone, compression, exchange and the across-timeframes flag. The
' constructor sets the type, version and defaults. ToBinary writes the derived fields in the order
' FromBinary reads them, as 14 fixed bytes plus the exchange string.
Imports EldeLin
Imports System.IO

Friend Class CDrawSettingsTironeLevels : Inherits CDrawSettingsLineBase
    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeTironeLevels
        Me.mnVersion = CURRENT_VERSION
        Me.lTag = -1  'defaults to null
        ' ToBinary writes sTPExchange with no Nothing check, and BinaryWriter.Write(String) throws
        ' on Nothing, so this default keeps a new instance writable.
        Me.sTPExchange = ""
        Me.bShowAcrossTimeframes = True
    End Sub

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
        oWriter.Write(sTPExchange)
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeTironeLevels
    End Function
End Class
