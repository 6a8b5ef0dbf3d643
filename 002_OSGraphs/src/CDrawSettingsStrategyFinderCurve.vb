' Holds per-strategy line colors, styles and widths for a strategy-finder curve, plus its chart
' zone, periodicity, compression and exchange, and serializes them after the base settings. The
' three arrays are indexed by strategy number through the Color, LineWidth and LineStyle
' properties, and DefaultColor supplies a fixed color for each strategy number. ToBinary and
' FromBinary both loop over mnNumStrategies, which is never written to the stream, so both sides
' must hold the same count for the record to line up.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility.CGDIPlus

Public Class CDrawSettingsStrategyFinderCurve : Inherits CDrawSettingsBase

    Private Const VERSION_1 As Int16 = 1
    Private Const CURRENT_VERSION As Int16 = VERSION_1

    Public nPeriodicity As enuPeriodicity
    Public nCompression As Int16
    Friend sTPExchange As String
    Public nChartZone As enuPCDChartZone
    ''' <summary>
    ''' These are parallel arrays: one index n selects the color, width and style of the same
    ''' strategy.
    ''' </summary>
    Private manColor() As Integer           'System.int32()
    Private manLineWidth() As Int16         'System.int16()
    Private manLineStyle() As enuLineStyle

    Private mnNumStrategies As Int32        'System.int32

    Private Function DefaultColor(ByVal nStrategy As Integer) As Integer
        ' Strategies 0 to 19 each get their own named color, and any other index, negative or 20
        ' and above, falls to Black. Each ARGB value passes through ReverseColor before it is
        ' returned.
        Select Case nStrategy
            Case 0
                Return ReverseColor(System.Drawing.Color.Blue.ToArgb)
            Case 1
                Return ReverseColor(System.Drawing.Color.Fuchsia.ToArgb)
            Case 2
                Return ReverseColor(System.Drawing.Color.Maroon.ToArgb)
            Case 3
                Return ReverseColor(System.Drawing.Color.DarkGreen.ToArgb)
            Case 4
                Return ReverseColor(System.Drawing.Color.Crimson.ToArgb)
            Case 5
                Return ReverseColor(System.Drawing.Color.Orange.ToArgb)
            Case 6
                Return ReverseColor(System.Drawing.Color.BlueViolet.ToArgb)
            Case 7
                Return ReverseColor(System.Drawing.Color.Red.ToArgb)
            Case 8
                Return ReverseColor(System.Drawing.Color.Brown.ToArgb)
            Case 9
                Return ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)
            Case 10
                Return ReverseColor(System.Drawing.Color.Tomato.ToArgb)
            Case 11
                Return ReverseColor(System.Drawing.Color.DarkSeaGreen.ToArgb)
            Case 12
                Return ReverseColor(System.Drawing.Color.Aqua.ToArgb)
            Case 13
                Return ReverseColor(System.Drawing.Color.DarkSlateGray.ToArgb)
            Case 14
                Return ReverseColor(System.Drawing.Color.CornflowerBlue.ToArgb)
            Case 15
                Return ReverseColor(System.Drawing.Color.Firebrick.ToArgb)
            Case 16
                Return ReverseColor(System.Drawing.Color.Salmon.ToArgb)
            Case 17
                Return ReverseColor(System.Drawing.Color.Olive.ToArgb)
            Case 18
                Return ReverseColor(System.Drawing.Color.Orchid.ToArgb)
            Case 19
                Return ReverseColor(System.Drawing.Color.PeachPuff.ToArgb)
            Case Else
                Return ReverseColor(System.Drawing.Color.Black.ToArgb)
        End Select
    End Function

    ''' <summary>
    ''' Because this property is declared Default, an instance can be indexed directly: settings(2)
    ''' reads or writes the color of strategy 2.
    ''' </summary>
    Default Public Property Color(ByVal nStrategy As Integer) As Integer
        Set(ByVal value As Integer)
            ' There is no bounds check here, so an index outside manColor throws
            ' IndexOutOfRangeException.
            manColor(nStrategy) = value
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manColor(nStrategy)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property LineWidth(ByVal nStrategy As Integer) As Int16
        Set(ByVal nLineWidth As Int16)
            manLineWidth(nStrategy) = nLineWidth
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manLineWidth(nStrategy)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property LineStyle(ByVal nStrategy As Integer) As enuLineStyle
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nStrategy) = nLineStyle
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manLineStyle(nStrategy)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        Dim n As Integer

        MyBase.FromBinary(oReader)

        ' Chart zone and periodicity are four-byte Int32 values here, so this header is 10 fixed
        ' bytes plus the length-prefixed exchange string.
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nPeriodicity = CType(oReader.ReadInt32, enuPeriodicity)
        nCompression = oReader.ReadInt16
        sTPExchange = oReader.ReadString

        ' Each strategy takes 10 bytes, written as color Int32, style Int32 and width Int16 in
        ' that order, so three strategies add 30 bytes.
        For n = 0 To mnNumStrategies - 1
            manColor(n) = oReader.ReadInt32
            manLineStyle(n) = CType(oReader.ReadInt32, enuLineStyle)
            manLineWidth(n) = oReader.ReadInt16
            ' A stored width of 0 loads as 1, so a zero width does not survive a write and read;
            ' any other value, negatives included, passes through unchanged.
            If manLineWidth(n) = 0 Then
                manLineWidth(n) = 1
            End If
        Next
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        Dim n As Integer

        MyBase.ToBinary(oWriter)

        oWriter.Write(CInt(nChartZone))
        oWriter.Write(CInt(nPeriodicity))
        oWriter.Write(nCompression)
        ' BinaryWriter.Write(String) throws on Nothing, so an unset exchange is written as an
        ' empty string.
        oWriter.Write(If(sTPExchange, String.Empty))

        For n = 0 To mnNumStrategies - 1
            oWriter.Write(manColor(n))
            oWriter.Write(CInt(manLineStyle(n)))
            oWriter.Write(manLineWidth(n))
        Next
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeStrategyFinderCurve
    End Function
End Class
