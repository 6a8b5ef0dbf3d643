' Shared helpers for the graph library: it defines the texture file and its size, maps the host's
' graph property ids onto a local enum, and logs unexpected calls. It also converts between bar
' offsets and dates through the data provider. Callers pass in both the provider and a texture
' handle; the module keeps no state of its own.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility.modAppUtils

Friend Module modGraphMain

    ''' <summary>
    ''' Appended directly to AppPath, so AppPath must not end with a backslash.
    ''' </summary>
    Public Const BITMAPPATH As String = "\Textures\AlertGraph.bmp"
    Public Const BITMAPSIZE As Short = 32

    ''' <summary>
    ''' Generic property ids (the host's enuGraphProp range) that CDrawGannFan answers.
    ''' </summary>
    Public Enum enuGraphPropIds
        ''' <summary>
        ''' These members reuse the host's enuGraphProp values, so they match the ids the host
        ''' sends.
        ''' </summary>
        enuChartZone = enuGraphProp.enuGraphPropChartZone
        enuPeriodicity = enuGraphProp.enuGraphPropDataPeriod
        enuCompression = enuGraphProp.enuGraphPropDataCompression
        enuTPExchange = enuGraphProp.enuGraphTPExchange
        enuShowAcrossTimeframes = enuGraphProp.enuGraphPropShowAcrossAllTimeframes
        ''' <summary>
        ''' Negative ids are local to this library and sit apart from the values copied from
        ''' enuGraphProp.
        ''' </summary>
        enuMeasureUnit = -9991
        enuMeasureIndicatorParams = -9990
    End Enum

    '***************************************************************************************************************************
    '* Main
    '***************************************************************************************************************************
    Public Sub Main()
        Dim sError As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Records a call that should not happen (e.g. a property write the graph does not allow).
    ''' </summary>
    Friend Sub Trap(ByVal sMessage As String)
        WLog(sMessage)
    End Sub

    Public Sub InitTexture(ByVal oPicture As IOTPicture, ByRef lTexture As Integer)
        ' The caller keeps the handle, and -1 means not loaded yet, so each handle is loaded only
        ' once. The color passed is magenta, OLE value &HFF00FF, ORed with &HFF000000, which gives
        ' &HFFFF00FF.
        If lTexture = -1 Then lTexture = oPicture.LoadTexture(AppPath & BITMAPPATH, BITMAPSIZE, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Magenta) Or &HFF000000)
    End Sub

    Friend Function ConvertTBOToDate(ByVal fTBO As Single, ByVal oDp As IOTDP, _
                                    ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As enuPeriodicity, _
                                    ByVal nCompressionInSettings As Short) As Date

        ' The result depends only on fTBO and the provider's current periodicity and compression.
        ' CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
        Return oDp.ConvertTBOToDate(CInt(fTBO), oDp.Periodicity, oDp.Compression)
    End Function

    Friend Function ConvertDateToTBO(ByVal dDate As Date, ByVal oDp As IOTDP, _
                                    ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As Integer, _
                                    ByVal nCompressionInSettings As Short) As Single

        Return oDp.ConvertDateToTBO(dDate, oDp.Periodicity, oDp.Compression)
    End Function
End Module
