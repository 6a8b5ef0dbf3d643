' Keeps equity-curve display settings: periodicity, compression, exchange, chart zone and, for
' each method, a color, line style and line width. Three parallel arrays hold the per-method
' values. The array size is set by FromBinary, and the count field records how many entries are
' valid. FromBinary reads the method count first, resizes the arrays when needed, and then reads
' one color, style and width triple per method. ToBinary writes the same layout back using that
' count.
Imports EldeLin
Public Class CDrawSettingsEquityCurve
    Inherits CDrawSettingsBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = VERSION_1

    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sTPExchange As String
    Public nChartZone As EldeLin.enuPCDChartZone

    ''' <summary>
    ''' mnNumMethods is the number of valid entries. It can be smaller than the array length after a
    ''' later load holds fewer methods.
    ''' </summary>
    Private mnNumMethods As Integer
    Private manColor() As Integer
    Private manLineWidth() As Short
    Private manLineStyle() As enuLineStyle

    ''' <summary>
    ''' Default property, so obj(n) returns the color of method n. The index must be below the size
    ''' the arrays were given in FromBinary.
    ''' </summary>
    Default Public Property Color(ByVal nMethod As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' If the filter accepts an exception, such as an out-of-range index, it is logged
                ' and the getter returns 0.
                Color = manColor(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setters have no error handling, so an index past the array end or arrays that
            ' were never sized will throw to the caller.
            manColor(nMethod) = Value
        End Set
    End Property

    ''' <summary>
    ''' Width of line
    ''' </summary>
    Public Property LineWidth(ByVal nMethod As Integer) As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineWidth = manLineWidth(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nMethod) = nLineWidth
        End Set
    End Property

    ''' <summary>
    ''' Style of line
    ''' </summary>
    Public Property LineStyle(ByVal nMethod As Integer) As enuLineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineStyle = manLineStyle(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nMethod) = nLineStyle
        End Set
    End Property

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        Dim n As Integer
        ' The count comes first in the stream. Chart zone and periodicity here are full Int32
        ' values, not the one-byte periodicity form the line classes use.
        Dim lNumMethods As Integer = oReader.ReadInt32()
        nChartZone = oReader.ReadInt32()
        Me.nPeriodicity = oReader.ReadInt32()
        Me.nCompression = oReader.ReadInt16()
        Me.sTPExchange = oReader.ReadString()
        ' Arrays are reallocated, which clears them, only when the incoming count is larger. For
        ' example, after a load of 3 methods a load of 2 keeps the length-3 arrays and overwrites
        ' entries 0 and 1. A count of 0 leaves the arrays untouched.
        If lNumMethods > mnNumMethods Then
            ReDim Me.manColor(lNumMethods - 1)
            ReDim Me.manLineWidth(lNumMethods - 1)
            ReDim Me.manLineStyle(lNumMethods - 1)
        End If
        For n = 0 To lNumMethods - 1
            Me.manColor(n) = oReader.ReadInt32()
            Me.manLineStyle(n) = oReader.ReadInt32()
            Me.manLineWidth(n) = oReader.ReadInt16()
            ' A stored width of 0 is raised to 1, so a loaded method always gets a visible line.
            If Me.manLineWidth(n) = 0 Then Me.manLineWidth(n) = 1
        Next n
        ' The count is stored last, after every entry has been read. ToBinary then writes exactly
        ' this many triples.
        mnNumMethods = lNumMethods
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        ' The layout mirrors FromBinary: count, zone, periodicity, compression, exchange, then a
        ' color (Int32), style (Int32) and width (Int16) for each method.
        oWriter.Write(CInt(Me.mnNumMethods))
        oWriter.Write(nChartZone)
        oWriter.Write(Me.nPeriodicity)
        oWriter.Write(nCompression)
        oWriter.Write(If(sTPExchange, String.Empty))
        Dim n As Integer
        For n = 0 To mnNumMethods - 1
            oWriter.Write(CInt(Me.manColor(n)))
            oWriter.Write(CInt(Me.manLineStyle(n)))
            oWriter.Write(CShort(manLineWidth(n)))
        Next n
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeEquityCurve
    End Function

End Class
