' Holds settings shared by segment, ray, line and support drawings and serializes them after the
' base line settings. The constructor defaults to the segment type, and CheckGraphType passes for
' it and for the three other line types. ToBinary and FromBinary move 16 fixed bytes plus two
' length-prefixed strings, exchange first and then template, in one shared order.
Imports EldeLin
Imports System.IO
Friend Class CDrawSettingsTrendline : Inherits CDrawSettingsLineBase
    Private Const VERSION_1 As Int16 = 1 ' original, was flag but stored wrong, should've been stored in nFlags
    Private Const VERSION_2 As Int16 = 2 ' nFlags rewritten so that colors were saved as unsigned, bug where color was truncated and chipped
    Private Const CURRENT_VERSION As Int16 = VERSION_2

    Friend nRealLine As Byte
    ''' <summary>
    ''' On the stream this is a plain byte, unlike the Int32 chart zone used by the other drawing
    ''' settings.
    ''' </summary>
    Friend nChartZone As Byte
    Friend lTag As Integer
    Friend bAlert As Boolean
    Friend nPeriod As enuPeriodicity
    Friend bEnabled As Boolean
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend sTemplate As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeSegment
        Me.bAlert = False
        bShowAcrossTimeframes = True    'ticket 1200 change default
        Me.lTag = -1  'defaults to null
        Me.mnVersion = VERSION_2
        Me.sTPExchange = ""
        ' Both strings go to BinaryWriter.Write(String) without a Nothing check, and that call
        ' throws on Nothing, so they start out empty.
        Me.sTemplate = ""
    End Sub

    ''' <summary>
    ''' Writes the fields in the order FromBinary reads them.
    ''' </summary>
    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(nRealLine)
        oWriter.Write(nChartZone)
        oWriter.Write(lTag)
        oWriter.Write(CShort(bAlert))
        oWriter.Write(CShort(nPeriod))
        oWriter.Write(CShort(bEnabled))
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(sTemplate)
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        nRealLine = oReader.ReadByte
        nChartZone = oReader.ReadByte
        lTag = oReader.ReadInt32
        bAlert = CBool(oReader.ReadInt16)
        ' Periodicity is stored as an Int16 here, not through the byte conversion most other
        ' drawings use.
        nPeriod = CShort(oReader.ReadInt16)
        bEnabled = CBool(oReader.ReadInt16)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
        sTemplate = oReader.ReadString
        bShowAcrossTimeframes = CBool(oReader.ReadInt16)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeSegment Or
               mnGraphType = enuGraphType.enuGraphTypeRay Or
               mnGraphType = enuGraphType.enuGraphTypeLine Or
               mnGraphType = enuGraphType.enuGraphTypeSupport
    End Function

End Class
