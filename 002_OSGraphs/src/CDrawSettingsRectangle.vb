' Keeps the settings of a rectangle drawing, which can also serve as an inside-range drawing, and
' serializes them after the base line settings. FromBinary and ToBinary share one field order,
' while the InRange flag lives only in memory and decides which graph type CheckGraphType accepts.
Imports EldeLin
Imports System.IO
Imports System.Runtime.InteropServices
Public Class CDrawSettingsRectangle : Inherits CDrawSettingsLineBase

    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Int16
    Friend sTPExchange As String
    ''' <summary>
    ''' This field is not part of the stream, so after FromBinary it keeps whatever value the
    ''' instance already had.
    ''' </summary>
    Private mbInRange As Boolean
    Friend bShowAcrossTimeframes As Boolean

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
        oWriter.Write(If(sTPExchange, String.Empty))
        oWriter.Write(CShort(bShowAcrossTimeframes))
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' With InRange False only the rectangle type passes, so InRange must be set True on the
        ' instance before an inside-range record can be validated.
        If mbInRange = True Then
            Return mnGraphType = enuGraphType.enuGraphTypeInsideRange
        Else
            Return mnGraphType = enuGraphType.enuGraphTypeRectangle
        End If
    End Function

    Public Property InRange() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbInRange
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbInRange = Value
            ' Setting False leaves mnGraphType unchanged, so clearing InRange does not switch an
            ' inside-range drawing back to the rectangle type.
            If mbInRange = True Then
                mnGraphType = enuGraphType.enuGraphTypeInsideRange
            End If
        End Set
    End Property
End Class
