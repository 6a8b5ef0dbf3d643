''' <summary>
''' Keeps the settings of an "eights" style level drawing: divisor, line extension, price labels,
''' width, scale and alert options. It streams them after the line base fields. CheckGraphType
''' accepts both the eights and the Fibonacci retracement graph types, so one record shape serves
''' both. FromBinary and ToBinary share a fixed order that uses Int16 for every flag and Int32 for
''' the scale type. After loading, a zero sub-type is replaced with the constructor default.
''' </summary>
Friend Class CDrawSettingsEights
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nDivideBy As Short
    Friend bExtendLines As Boolean
    Friend bPriceLabels As Boolean
    Friend fWidth As Single
    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend bAlert As Boolean
    Friend bAlertEnabled As Boolean
    Friend nAlertLine As Short
    Friend bAutoCalcAlert As Boolean
    Friend bAlertAbove As Boolean
    Friend nSubType As Short
    Friend nScaleType As Integer
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeEights
        Me.lTag = -1
        ' Defaults for a new drawing. The divisor is 8, price labels are on, alerts are enabled
        ' and auto-calculated, and the sub-type is 7. The two fWidth assignments leave it at 14.
        Me.nDivideBy = 8
        Me.fWidth = 0
        Me.bExtendLines = False
        Me.bPriceLabels = True
        Me.nScaleType = 11
        Me.mnVersion = VERSION_1
        Me.fWidth = 14
        Me.nAlertLine = 0
        Me.bAlertEnabled = True
        Me.bAutoCalcAlert = True
        Me.nSubType = 7
        Me.sTPExchange = ""
        Me.bShowAcrossTimeframes = True
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        ' Reads in the same order that ToBinary writes: divisor, two flags, width, periodicity
        ' byte, real line, tag, zone, compression, five alert fields, sub-type, scale type,
        ' exchange and the timeframes flag.
        Me.nDivideBy = oReader.ReadInt16()
        Me.bExtendLines = (oReader.ReadInt16 <> 0)
        Me.bPriceLabels = (oReader.ReadInt16 <> 0)
        Me.fWidth = oReader.ReadSingle()
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.bAlert = (oReader.ReadInt16 <> 0)
        Me.bAlertEnabled = (oReader.ReadInt16 <> 0)
        Me.nAlertLine = oReader.ReadInt16()
        Me.bAutoCalcAlert = (oReader.ReadInt16 <> 0)
        Me.bAlertAbove = (oReader.ReadInt16 <> 0)
        Me.nSubType = oReader.ReadInt16()
        Me.nScaleType = oReader.ReadInt32()
        Me.sTPExchange = oReader.ReadString()
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
        ' A stored sub-type of 0 falls back to 7, the same value the constructor uses.
        If Me.nSubType = 0 Then Me.nSubType = 7
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.nDivideBy)
        oWriter.Write(CShort(Me.bExtendLines))
        oWriter.Write(CShort(Me.bPriceLabels))
        oWriter.Write(Me.fWidth)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(nCompression)
        oWriter.Write(CShort(Me.bAlert))
        oWriter.Write(CShort(bAlertEnabled))
        oWriter.Write(nAlertLine)
        oWriter.Write(CShort(bAutoCalcAlert))
        oWriter.Write(CShort(bAlertAbove))
        oWriter.Write(Me.nSubType)
        oWriter.Write(Me.nScaleType)
        oWriter.Write(Me.sTPExchange)
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' `Or` evaluates both comparisons. The result is True for either of the two graph types.
        Return Me.mnGraphType = enuGraphType.enuGraphTypeEights Or Me.mnGraphType = enuGraphType.enuGraphTypeFibonacciRetracement
    End Function

End Class
