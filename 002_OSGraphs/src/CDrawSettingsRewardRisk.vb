' Holds a reward/risk drawing's flags, width, ratio, decimals, scale type, periodicity and
' exchange data, and serializes them after the base line settings. The constructor sets the type,
' the version and defaults such as a width of 14 and a ratio of 3.0. FromBinary must mirror
' ToBinary's field order and byte widths exactly.
Imports EldeLin
Imports System.IO

Friend Class CDrawSettingsRewardRisk : Inherits CDrawSettingsLineBase

    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend bExtendLines As Boolean
    Friend bPriceLabels As Boolean
    Friend fWidth As Single
    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend nDecimals As Int16
    Friend fRatio As Single
    Friend nScaleType As Integer
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        mnGraphType = enuGraphType.enuGraphTypeRewardRisk
        Me.lTag = -1  'defaults to null
        Me.bExtendLines = False
        Me.bPriceLabels = True
        Me.nScaleType = 11
        Me.mnVersion = CURRENT_VERSION
        Me.fWidth = 14
        Me.fRatio = 3.0
        Me.sTPExchange = ""
        Me.bShowAcrossTimeframes = True                     'ticket 1200 change to default true
    End Sub

    ''' <summary>
    ''' Writes the fields in the order FromBinary reads them.
    ''' </summary>
    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(CShort(bExtendLines))
        oWriter.Write(CShort(bPriceLabels))
        oWriter.Write(fWidth)
        ' Periodicity and nRealLine go out as Int16 here, not as the single byte most other
        ' drawings use. That makes this layout 34 fixed bytes plus the length-prefixed exchange
        ' string.
        oWriter.Write(CShort(nPeriod))
        oWriter.Write(CShort(nRealLine))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(nDecimals)
        oWriter.Write(fRatio)
        oWriter.Write(nScaleType)
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        bExtendLines = CBool(oReader.ReadInt16)
        bPriceLabels = CBool(oReader.ReadInt16)
        fWidth = oReader.ReadSingle

        nPeriod = CType(oReader.ReadInt16, enuPeriodicity)
        ' CByte narrows the stored Int16 back to a byte and throws OverflowException for values
        ' outside 0 to 255; a value written from a Byte field always stays inside that range.
        nRealLine = CByte(oReader.ReadInt16)
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
        nDecimals = oReader.ReadInt16
        fRatio = oReader.ReadSingle
        nScaleType = oReader.ReadInt32
        bShowAcrossTimeframes = CBool(oReader.ReadInt16)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeRewardRisk
    End Function
End Class
