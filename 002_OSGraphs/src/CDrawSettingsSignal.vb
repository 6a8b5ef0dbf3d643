Imports EldeLin
Imports System.IO
''' <summary>
''' Settings for a single signal marker placed at one date and price.
''' </summary>
Friend Class CDrawSettingsSignal : Inherits CDrawSettingsBase
    Private Const VERSION_1 As Int16 = 1 ' original
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nSignal As enuSignals
    Friend dX1 As Date
    Friend fY1 As Single
    Friend fWidth As Single
    Friend nPeriod As enuPeriodicity
    Friend bNoClip As Boolean
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    Friend bShowAcrossTimeframes As Boolean

    Public Sub New()
        Me.mnGraphType = enuGraphType.enuGraphTypeSignal
        Me.lTag = -1  'defaults to null
        Me.mnVersion = CURRENT_VERSION
        Me.fWidth = 1  'default to line width of 1
        'Note dont add anything to version 1 for it will screw up "demand points"
        Me.bNoClip = False  ' default, if true then is a demand point
        Me.bShowAcrossTimeframes = True  'ticket 1200 change to default true
        Me.sTPExchange = ""
    End Sub

    ''' <summary>
    ''' Writes the fields in the order FromBinary reads them.
    ''' </summary>
    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(CInt(nSignal))
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fWidth)
        oWriter.Write(CShort(nPeriod))
        oWriter.Write(CShort(bNoClip))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(sTPExchange)
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)

        nSignal = CType(oReader.ReadInt32, enuSignals)
        ' The date is stored as an OLE Automation double.
        dX1 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fWidth = oReader.ReadSingle

        ' Periodicity is a raw Int16. The no-clip flag that follows takes two bytes, and any
        ' nonzero value reads as True.
        nPeriod = CType(oReader.ReadInt16, enuPeriodicity)
        bNoClip = CBool(oReader.ReadInt16)
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString
        bShowAcrossTimeframes = CBool(oReader.ReadInt16)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeSignal
    End Function
End Class
