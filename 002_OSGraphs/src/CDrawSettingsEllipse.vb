''' <summary>
''' Keeps ellipse or arc drawing settings and streams them after the line base fields. The layout is
''' periodicity byte, real line, tag, zone, compression, exchange and the timeframes flag. The
''' private arc flag picks which graph type CheckGraphType expects. The flag is not part of the
''' stream, so it must be set through Arc before the check runs.
''' </summary>
Public Class CDrawSettingsEllipse
    Inherits EldeLin.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Friend nPeriod As EldeLin.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As EldeLin.enuPCDChartZone
    Friend nCompression As Short
    Friend sTPExchange As String
    Private mbArc As Boolean
    Friend bShowAcrossTimeframes As Boolean

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Me.nPeriod = ByteToPeriodicity(oReader.ReadByte())
        Me.nRealLine = oReader.ReadByte()
        Me.lTag = oReader.ReadInt32
        Me.nChartZone = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        Me.bShowAcrossTimeframes = (oReader.ReadInt16 <> 0)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(Me.PeriodicityToByte(Me.nPeriod))
        oWriter.Write(Me.nRealLine)
        oWriter.Write(Me.lTag)
        oWriter.Write(Me.nChartZone)
        oWriter.Write(nCompression)
        ' The class has no constructor, so the exchange text can still be Nothing here. An empty
        ' string is written in its place.
        oWriter.Write(If(sTPExchange, String.Empty))
        oWriter.Write(CShort(Me.bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' The arc flag decides the accepted type. An arc instance whose graph type is still
        ' Ellipse fails the check.
        If mbArc Then
            Return mnGraphType = enuGraphType.enuGraphTypeArc
        Else
            Return mnGraphType = enuGraphType.enuGraphTypeEllipse
        End If
    End Function

    Public Property Arc() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' If an exception passes the native-exception filter, it is logged and the getter
                ' returns False, the Boolean default.
                Arc = mbArc
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbArc = value
            ' Setting True also switches the graph type to Arc. Setting False leaves the current
            ' graph type as it is.
            If mbArc Then mnGraphType = enuGraphType.enuGraphTypeArc
        End Set
    End Property

End Class
