Public MustInherit Class CDrawSettingsLineBase
    Inherits CDrawSettingsBase

    ' Properties
    Public dX1 As Date
    Public dX2 As Date
    Public fY1 As Single
    Public fY2 As Single
    Public lLineStyle As Integer = 0
    Public lLineWidth As Integer = 1
    Public lColor As Integer = -16711936
    Public nLenRead As Integer

    ' Protected Methods
    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        ' The field order here must match FromBinary exactly. It adds two 8-byte OLE dates, two
        ' 4-byte Singles and three Int32s, which is 36 bytes after the 7-byte header.
        MyBase.ToBinary(oWriter)

        ' Data
        oWriter.Write(dX1.ToOADate) ' X1 (Date)
        oWriter.Write(dX2.ToOADate) ' X2 (Date)
        oWriter.Write(fY1) ' Y1 (Single)
        oWriter.Write(fY2) ' Y2 (Single)
        oWriter.Write(lLineStyle) ' LineStyle
        oWriter.Write(lLineWidth) ' LineWidth
        oWriter.Write(lColor) ' Color
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        ' Data
        dX1 = Date.FromOADate(oReader.ReadDouble) ' X1 (Date)
        dX2 = Date.FromOADate(oReader.ReadDouble) ' X2 (Date)
        fY1 = oReader.ReadSingle ' Y1 (Single)
        fY2 = oReader.ReadSingle ' Y2 (Single)
        lLineStyle = oReader.ReadInt32 ' LineStyle
        lLineWidth = oReader.ReadInt32 ' LineWidth
        lColor = oReader.ReadInt32 ' Color
    End Sub

End Class
