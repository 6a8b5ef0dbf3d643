''' <summary>
''' Adds a trend line's two endpoints, line style, width and color to the base settings record,
''' written and read in the same order after the base fields.
''' </summary>
Public MustInherit Class CDrawSettingsLineBase
    Inherits CDrawSettingsBase

    Public dX1 As Date
    Public dX2 As Date
    Public fY1 As Single
    Public fY2 As Single
    Public lLineStyle As Integer ' LINE_STYLE_ALTERNATE, LINE_STYLE_DASH, LINE_STYLE_DASHDOT, LINE_STYLE_DASHDOT2, LINE_STYLE_DOT, 
    Public lLineWidth As Integer
    Public lColor As Integer
    Public nLenRead As Integer

    Protected Const LENGTH1 As Integer = 36

    Public Sub New()
        MyBase.New()
        ' The 36 bytes are two 8-byte OLE Automation dates, two 4-byte singles and three 4-byte
        ' integers, making mnStructLen 40.
        mnStructLen += LENGTH1
        lLineStyle = 0 ' enuLineStyleAlternate
        lLineWidth = 1
        lColor = &HFF00FF00
    End Sub

    Protected Overloads Overrides Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        ' Dates are stored as OLE Automation doubles and rebuilt with Date.FromOADate on load.
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(dX2.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fY2)
        oWriter.Write(lLineStyle)
        oWriter.Write(lLineWidth)
        oWriter.Write(lColor)
    End Sub

    Protected Overloads Overrides Sub FromBinary(ByVal oReader As IO.BinaryReader)
        MyBase.FromBinary(oReader)
        nLenRead += 4 ' Retrieving mnVersion for this derived class 
        dX1 = Date.FromOADate(oReader.ReadDouble)
        dX2 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fY2 = oReader.ReadSingle
        lLineStyle = oReader.ReadInt32
        lLineWidth = oReader.ReadInt32
        lColor = oReader.ReadInt32
    End Sub
End Class
