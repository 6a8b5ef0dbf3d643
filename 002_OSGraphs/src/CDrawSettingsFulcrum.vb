''' <summary>
''' Keeps a fulcrum drawing: a midpoint date and price, plus width, color and style for three lines,
''' namely the trading cushion, fulcrum cushion and fulcrum line. It streams them after the line
''' base fields. The record's field types differ from the other line records: chart zone is a single
''' byte, and periodicity and every line style are Int16. FromBinary and ToBinary must match field
''' for field.
''' </summary>
Friend Class CDrawSettingsFulcrum
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nRealLine As Byte
    ''' <summary>
    ''' A Byte here, not the chart-zone enum used by the other drawings. It takes one byte in the
    ''' stream.
    ''' </summary>
    Friend nChartZone As Byte
    Friend lTag As Integer
    Friend nPeriod As EldeLin.enuPeriodicity
    Friend bEnabled As Boolean
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend nTradingCushionWidth As Short
    Friend nTradingCushionStyle As EldeLin.enuLineStyle
    Friend nTradingCushionColor As Integer
    Friend nFulcrumCushionWidth As Short
    Friend nFulcrumCushionStyle As EldeLin.enuLineStyle
    Friend nFulcrumCushionColor As Integer
    Friend nFulcrumWidth As Short
    Friend nFulcrumStyle As EldeLin.enuLineStyle
    Friend nFulcrumColor As Integer
    Friend dDateMid As Date
    Friend fPriceMid As Single

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeFulcrum
        Me.lTag = -1
        Me.mnVersion = VERSION_1
        Me.nTradingCushionWidth = 1
        Me.nFulcrumCushionWidth = 1
        Me.nFulcrumWidth = 1
        Me.nTradingCushionStyle = enuLineStyle.enuLineStyleDot
        ' All three lines default to goldenrod. Each color is passed through
        ' OSUtility.CGDIPlus.ReverseColor before it is stored.
        Me.nTradingCushionColor = OSUtility.CGDIPlus.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)
        Me.nFulcrumCushionStyle = enuLineStyle.enuLineStyleDot
        Me.nFulcrumCushionColor = OSUtility.CGDIPlus.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)
        Me.nFulcrumStyle = enuLineStyle.enuLineStyleSolid
        Me.nFulcrumColor = OSUtility.CGDIPlus.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)
        Me.sTPExchange = ""
    End Sub

    ''' <summary>
    ''' The layout differs from the other records. The midpoint date (OLE double) and price come
    ''' first, and periodicity is a raw Int16 without ByteToPeriodicity.
    ''' </summary>
    ''' <summary>
    ''' Writes the fields in the order FromBinary reads them.
    ''' </summary>
    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        ' The base fields go first. The midpoint date follows as an OLE Automation double via
        ' ToOADate, then the price as a Single.
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.dDateMid.ToOADate)
        oWriter.Write(Me.fPriceMid)
        oWriter.Write(Me.nRealLine)
        ' Both real line and chart zone are single bytes, so they occupy two adjacent bytes before
        ' the Int32 tag.
        oWriter.Write(Me.nChartZone)
        oWriter.Write(Me.lTag)
        ' The enum is narrowed with CShort, so it must fit in Int16. FromBinary reads it back as
        ' Int16.
        oWriter.Write(CShort(Me.nPeriod))
        oWriter.Write(CShort(Me.bEnabled))
        oWriter.Write(Me.nCompression)
        oWriter.Write(Me.sTPExchange)
        ' Each line is written as width (Int16), color (Int32) and style (Int16). That triple
        ' repeats for the trading cushion, the fulcrum cushion and the fulcrum line.
        oWriter.Write(Me.nTradingCushionWidth)
        oWriter.Write(Me.nTradingCushionColor)
        oWriter.Write(CShort(Me.nTradingCushionStyle))
        oWriter.Write(Me.nFulcrumCushionWidth)
        oWriter.Write(Me.nFulcrumCushionColor)
        oWriter.Write(CShort(Me.nFulcrumCushionStyle))
        oWriter.Write(Me.nFulcrumWidth)
        oWriter.Write(Me.nFulcrumColor)
        oWriter.Write(CShort(Me.nFulcrumStyle))
    End Sub

    ''' <summary>
    ''' The base fields are read first. If any read below changes type or moves, every later field
    ''' shifts and loads garbage.
    ''' </summary>
    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Me.dDateMid = Date.FromOADate(oReader.ReadDouble)
        Me.fPriceMid = oReader.ReadSingle
        Me.nRealLine = oReader.ReadByte()
        Me.nChartZone = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nPeriod = oReader.ReadInt16()
        Me.bEnabled = (oReader.ReadInt16 <> 0)
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.nTradingCushionWidth = oReader.ReadInt16()
        Me.nTradingCushionColor = oReader.ReadInt32
        ' Each style is read as Int16 and converted to the line-style enum, to match the CShort in
        ' ToBinary.
        Me.nTradingCushionStyle = oReader.ReadInt16()
        Me.nFulcrumCushionWidth = oReader.ReadInt16()
        Me.nFulcrumCushionColor = oReader.ReadInt32
        Me.nFulcrumCushionStyle = oReader.ReadInt16()
        Me.nFulcrumWidth = oReader.ReadInt16()
        Me.nFulcrumColor = oReader.ReadInt32
        Me.nFulcrumStyle = oReader.ReadInt16()
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return Me.mnGraphType = enuGraphType.enuGraphTypeFulcrum
    End Function

End Class
