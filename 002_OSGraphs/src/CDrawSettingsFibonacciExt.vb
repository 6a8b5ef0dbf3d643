' Keeps a Fibonacci extension drawing and streams it after the plain settings base. It carries its
' own color, style and width, and three anchor points, each a date and a price. ToBinary writes
' periodicity as a byte, real line, tag, zone, compression and exchange. Next come the color,
' style (Int32) and width (Int16), then three dates, three prices and the timeframes flag.
' FromBinary reads them back in that same order.
Imports EldeLin
Public Class CDrawSettingsFibonacciExt
    Inherits CDrawSettingsBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend sTPExchange As String
    Friend lColor As Integer
    Friend lLineWidth As Short
    Friend lLineStyle As enuLineStyle
    ''' <summary>
    ''' Anchor i is the pair dXi and fYi. The three points are kept as separate fields, not as an
    ''' array.
    ''' </summary>
    Friend dX1 As Date
    Friend dX2 As Date
    Friend dX3 As Date
    Friend fY1 As Single
    Friend fY2 As Single
    Friend fY3 As Single
    Friend bShowAcrossTimeframes As Boolean

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.lColor = oReader.ReadInt32
        Me.lLineStyle = oReader.ReadInt32
        Me.lLineWidth = oReader.ReadInt16
        ' Dates travel as OLE Automation doubles, so FromOADate here must match the ToOADate calls
        ' in ToBinary.
        Me.dX1 = Date.FromOADate(oReader.ReadDouble)
        Me.dX2 = Date.FromOADate(oReader.ReadDouble)
        Me.dX3 = Date.FromOADate(oReader.ReadDouble)
        Me.fY1 = oReader.ReadSingle
        Me.fY2 = oReader.ReadSingle
        Me.fY3 = oReader.ReadSingle
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(Me.nCompression)
        ' No constructor sets the exchange text, so Nothing is replaced by an empty string before
        ' writing.
        oWriter.Write(If(Me.sTPExchange, String.Empty))
        oWriter.Write(Me.lColor)
        oWriter.Write(Me.lLineStyle)
        oWriter.Write(Me.lLineWidth)
        oWriter.Write(Me.dX1.ToOADate())
        oWriter.Write(Me.dX2.ToOADate())
        oWriter.Write(Me.dX3.ToOADate())
        oWriter.Write(Me.fY1)
        oWriter.Write(Me.fY2)
        oWriter.Write(Me.fY3)
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeFibonacciExt
    End Function

End Class
