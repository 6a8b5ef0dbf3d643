' Draws and edits a triangular signal marker on a chart picture. The triangle is anchored at one
' apex, given as a horizontal user value from ConvertDateToTBO plus a price, and has a base width
' in the same horizontal units. Persistent values live in a CDrawSettingsSignal object:
' GetSettings and SetSettings serialise it, GetProperties and SetProperties expose it by id, and
' Initialize attaches the picture and data provider and turns the stored date back into a
' horizontal value. CalcDeviceCoords turns anchor and width into three pixel vertices; the mouse
' handlers hit-test and edit those vertices, and CalcUserCoords writes them back. While dragging,
' drawing uses an XOR pen, so each redraw of the same shape erases it; MouseUp then snaps to whole
' units and reports changes through GraphChange.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ControlChars

Imports EldeLin
Imports OSUtility
Imports OSUtility.modGraphUtils

<ComClass("35595B02-3F85-4F33-8FE5-21902ED5E796", "17B6777D-F142-46A0-BF62-51BFE1B4DA29")> _
Public Class CDrawSignal
    Inherits CGraphBase

    ''' <summary>
    ''' Triangle height is the base width times this ratio. A 10 pixel base gives a 12 pixel height.
    ''' </summary>
    Private Const SIG_RATIO As Single = 1.2!
	
	''' <summary>
	''' Property ids accepted by GetProperties and SetProperties, alongside the shared
	''' enuPCDProperty ids handled in the same Select Case.
	''' </summary>
	Enum enuSignalProp As Short
		enuSignalPropSignal
		enuSignalPropDate1
		enuSignalPropPrice1
		enuSignalPropWidth
        enuSignalPropNoClip
		enuSignalPropReal
        enuSignalPropTag
    End Enum

    ''' <summary>
    ''' Which part of the triangle a hit-test found: one of the three vertex handles, the whole
    ''' shape, or nothing.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone
        enuSelectPoint1
        enuSelectPoint2
        enuSelectPoint3
        enuSelectAll
    End Enum

    ''' <summary>
    ''' Picture the marker draws on; it also converts between user and device (pixel) coordinates.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' True while a left-button drag is in progress. Draw and DrawSelection then use the XOR pen,
    ''' and MouseMove and MouseUp act only while it is set.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' The part grabbed at MouseDown; MouseMove uses it to pick which vertex or whole-shape move to
    ''' apply.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the marker is anchored to data, either by a loaded date through SetSettings and
    ''' Initialize or by the first left click from MouseDown. While False, any click counts as a hit
    ''' on the whole shape.
    ''' </summary>
    Private mbRealSignal As Boolean

    ''' <summary>
    ''' Apex in user units: mfX1 is the horizontal value, mfY1 the price.
    ''' </summary>
    Private mfX1 As Single
    Private mfY1 As Single
    ''' <summary>
    ''' Pixel vertices: 1 is the apex, 2 and 3 are the two base corners, which always share one Y
    ''' from CalcDeviceCoords.
    ''' </summary>
    Private mfDevX1 As Single
    Private mfDevY1 As Single
    Private mfDevX2 As Single
    Private mfDevY2 As Single
    Private mfDevX3 As Single
    Private mfDevY3 As Single

    ''' <summary>
    ''' Apex and width captured at MouseDown; MouseUp compares against them to decide whether to
    ''' fire GraphChange.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfY1Orig As Single
    Private mfWidthOrig As Single

    ''' <summary>
    ''' Last mouse position in user units. A whole-shape drag moves the apex by the difference from
    ''' this position.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    ''' <summary>
    ''' Viewport passed in by the last Draw or MouseDown, reused when MouseMove and MouseUp redraw
    ''' on their own.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    Private moSettings As CDrawSettingsSignal

    ''' <summary>
    ''' Returns "CDrawSignal: " followed by the data provider's symbol when one is attached.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sStack As String = String.Empty
            Try
                Dim sDesc As String = "CDrawSignal: "
                If Not moDP Is Nothing Then sDesc &= moDP.Symbol
                Name = sDesc
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                ' Runs only when FilterNativeException returned True for the exception; otherwise
                ' it propagates to the caller. After logging, the property returns Nothing.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the value behind a property id. Signal ids and enuPCDProperty ids share one Select
    ''' Case, so their numeric values must not collide. Unknown ids return 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sStack As String = String.Empty
        Try

            Select Case nPropId
                Case enuSignalProp.enuSignalPropSignal
                    GetProperties = moSettings.nSignal

                Case enuSignalProp.enuSignalPropDate1
                    GetProperties = moSettings.dX1

                Case enuSignalProp.enuSignalPropPrice1
                    GetProperties = moSettings.fY1

                Case enuSignalProp.enuSignalPropWidth
                    GetProperties = moSettings.fWidth

                Case enuSignalProp.enuSignalPropNoClip
                    GetProperties = moSettings.bNoClip

                ' The Real flag comes from the object's own state, not from the serialised
                ' settings.
                Case enuSignalProp.enuSignalPropReal
                    GetProperties = mbRealSignal

                Case enuSignalProp.enuSignalPropTag
                    GetProperties = moSettings.lTag

                Case enuPCDProperty.enuPCDPropChartZone
                    GetProperties = moSettings.nChartZone

                Case enuPCDProperty.enuPCDPropPeriod
                    GetProperties = moSettings.nPeriod

                Case enuPCDProperty.enuPCDPropCompression
                    GetProperties = moSettings.nCompression

                Case enuPCDProperty.enuPCDPropTradeExchange
                    GetProperties = moSettings.sTPExchange

                Case enuPCDProperty.enuPCDPropShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes

                Case Else
                    GetProperties = 0

            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Stores a value by property id. Each cast throws when Value does not convert, and that
    ''' exception goes through the same filtered Catch. Unknown ids are ignored.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)

        Dim sStack As String = String.Empty
        Try

            Select Case nPropID
                Case enuSignalProp.enuSignalPropSignal
                    moSettings.nSignal = CType(Value, enuSignals)

                Case enuSignalProp.enuSignalPropDate1
                    moSettings.dX1 = CDate(Value)

                Case enuSignalProp.enuSignalPropPrice1
                    moSettings.fY1 = CSng(Value)

                Case enuSignalProp.enuSignalPropWidth
                    moSettings.fWidth = CSng(Value)

                Case enuSignalProp.enuSignalPropTag
                    moSettings.lTag = CInt(Value)

                Case enuSignalProp.enuSignalPropNoClip
                    moSettings.bNoClip = CBool(Value)

                Case enuSignalProp.enuSignalPropReal
                    ' Setting Real before SetSettings makes SetSettings convert the loaded date at
                    ' once instead of waiting for Initialize.
                    mbRealSignal = CBool(Value)

                Case enuPCDProperty.enuPCDPropChartZone
                    moSettings.nChartZone = DirectCast(Value, enuPCDChartZone)

                Case enuPCDProperty.enuPCDPropPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)

                Case enuPCDProperty.enuPCDPropCompression
                    moSettings.nCompression = CShort(Value)

                Case enuPCDProperty.enuPCDPropTradeExchange
                    moSettings.sTPExchange = CStr(Value)

                Case enuPCDProperty.enuPCDPropShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)

                ' These ids are accepted and deliberately do nothing here.
                Case enuPCDProperty.enuPropDP
                Case enuPCDProperty.enuPCDPropChartSymbol
                Case enuPCDProperty.enuPCDPropChartType

            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Sub


    Public Overrides Function GetTag() As Object
        Dim sStack As String = String.Empty
        Try
            GetTag = moSettings.lTag
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sStack As String = String.Empty
        Try
            moSettings.lTag = CInt(Value)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Sub


    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sStack As String = String.Empty
            Try
                Type = moSettings.GraphType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Selection state; the getter returns the flag that Draw checks before drawing handles.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Dim sStack As String = String.Empty
            Try
                Selected = mbSelected
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get

        Set(ByVal Value As Boolean)
            ' DrawSelection runs only when the value changes. The setter writes mbSelected, which
            ' the getter reads and which decides whether Draw shows handles.
            Dim bRedraw As Boolean = (mbSelected <> Value)
            mbSelected = Value
            If bRedraw Then DrawSelection()
        End Set
    End Property

    ''' <summary>
    ''' Serialises the settings, or returns Nothing when IsEmpty. The horizontal value is turned
    ''' back into a date only when the chart's periodicity and compression match the stored ones,
    ''' since that value is computed for one timeframe. The price is always copied from mfY1.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sStack As String = String.Empty
        Try
            If IsEmpty Then
                Return Nothing

            Else
                If Not moDP Is Nothing Then
                    If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                        moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                    moSettings.fY1 = mfY1
                End If
                ' WriteToBinary runs only after dX1 and fY1 are brought up to date from the edited
                ' apex.
                Return moSettings.WriteToBinary()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads serialised settings. When a data provider is attached and the marker was already
    ''' flagged real, the loaded date and price are converted to the apex and pixel vertices at
    ''' once. mbRealSignal is then set True either way, so a later Initialize does the conversion.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal Value() As Byte)
        Dim sStack As String = String.Empty
        Try

            moSettings.LoadFromBinary(Value)
            If Not moDP Is Nothing And mbRealSignal Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                CalcDeviceCoords()
            End If
            mbRealSignal = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when a data provider is attached, the marker is not selected, and either the apex
    ''' X or the width is zero. With no provider it is always False. Because New sets mbSelected, a
    ''' freshly created marker never reports empty until it is deselected.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sStack As String = String.Empty
            Try
                IsEmpty = (Not moDP Is Nothing) And ((Not mbSelected) And ((mfX1 = 0) Or (moSettings.fWidth = 0)))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Attaches the picture and data provider; with no provider it stops after storing them. A
    ''' marker not yet anchored adopts the chart's periodicity, compression and exchange. An
    ''' anchored one converts its stored date to the apex.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

        Dim sStack As String = String.Empty
        Try

            MyBase.moDP = oDP
            moPCD = oPicture
            If moDP Is Nothing Then Exit Sub

            If Not mbRealSignal Then
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                'If the real signal variables have been set then this signal has been set using tools or the API
                If moSettings.dX1 <> System.DateTime.FromOADate(0) Then
                    ' The conversion uses the stored periodicity and compression, not the chart's,
                    ' so the date maps to the bar it was saved against.
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                Else
                    ' A stored date equal to the OLE zero date counts as unset, so the marker goes
                    ' back to being placed by the next click.
                    mbRealSignal = False
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Hit-tests without the vertex boxes (bBoxes False), so only the edges or interior count.
    ''' Returns True when the point hits the marker. An unanchored marker always reports a hit.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sStack As String = String.Empty
        Try

            Dim nSelect As enuSelect

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Draws the triangle: first an outline whose base is pushed out by one pixel in each
    ''' direction, then the filled polygon. The picture's draw mode, clip and line style are saved
    ''' first and put back at the end. The start and end record arguments are not used.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim sStack As String = String.Empty
        Try

            Dim nTmpDrawMode As enuPCDDrawMode
            Dim nDrawMode As enuPCDDrawMode
            Dim nLineStyle As enuLineStyle
            Dim lColor As Integer
            Dim bUseClip As Boolean

            Dim fX(3) As Single
            Dim fY(3) As Single

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            nTmpDrawMode = moPCD.DrawMode
            bUseClip = moPCD.UseClip

            nLineStyle = moPCD.LineStyle
            ' Vertices are in pixels, so the picture is switched to screen scale before drawing.
            moPCD.DrawScale = enuScales.enuScaleScreen
            moPCD.LineStyle = enuLineStyle.enuLineStyleSolid

            ' While dragging, the XOR pen lets the same call both draw and erase the shape.
            nDrawMode = DirectCast(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
            moPCD.DrawMode = nDrawMode

            ' bNoClip lets the marker draw outside the plot's clip region.
            moPCD.UseClip = Not moSettings.bNoClip
            moPCD.LineWidth = 1

            'To prevent artifacts from the Xor drawing we draw the
            'inverse signal with a slightly larger vertices
            If Not mbMouseIn Then CalcDeviceCoords()

            ' Base corners move one pixel outward horizontally; the closing point repeats the apex
            ' to shut the outline.
            fX(0) = mfDevX1
            fX(1) = mfDevX2 - 1
            fX(2) = mfDevX3 + 1
            fX(3) = fX(0)

            ' Example: for a long signal with apex Y 100 and base Y 112, the outline runs from 99
            ' to 113, one pixel beyond each end.
            If SigSign(moSettings.nSignal) > 0 Then
                'Has to consider if the device coords is inverted
                fY(0) = mfDevY1 - 1
                fY(1) = mfDevY2 + 1
                fY(2) = mfDevY3 + 1
                fY(3) = fY(0)
            Else
                fY(0) = mfDevY1 + 1
                fY(1) = mfDevY2 - 1
                fY(2) = mfDevY3 - 1
                fY(3) = fY(0)
            End If

            ' Plain long and short signals use a white outline. Reinforcing signals reuse their
            ' palette line colour.
            If moSettings.nSignal = enuSignals.enuSignalsLong Or moSettings.nSignal = enuSignals.enuSignalsShort Then
                lColor = &HFFFFFF
            Else
                lColor = ColorTranslator.ToOle(GetLineColor(moSettings.nSignal))
            End If

            moPCD.PolyLine(fX, fY, 4, lColor)

            fX(0) = mfDevX1
            fX(1) = mfDevX2
            fX(2) = mfDevX3
            fX(3) = fX(0)
            fY(0) = mfDevY1
            fY(1) = mfDevY2
            fY(2) = mfDevY3
            fY(3) = fY(0)

            ' Filled triangle at the exact vertices, with colours chosen by signal type.
            moPCD.Polygon(fX, fY, 4, ColorTranslator.ToOle(GetLineColor(moSettings.nSignal)), ColorTranslator.ToOle(GetFillColor(moSettings.nSignal)))

            ' Handles are drawn after the body so they sit on top.
            If mbSelected Then DrawSelection()

            moPCD.DrawScale = enuScales.enuScaleScreen
            moPCD.DrawMode = nTmpDrawMode
            moPCD.UseClip = bUseClip
            moPCD.LineStyle = nLineStyle

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Sub


    ''' <summary>
    ''' Hit-tests with the vertex boxes enabled. A drag still open from a missed MouseUp is finished
    ''' first. Only the left button starts a drag. Returns True and sets Selected when something was
    ''' hit.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sStack As String = String.Empty
        Try
            Dim nSelect As enuSelect

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' DoSelection recomputes the pixel vertices, so it runs before the originals are
            ' captured.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, True)
            If (nButton And enuMouseButtons.enuLeftButton) <> 0 Then

                mfX1Orig = mfX1
                mfY1Orig = mfY1
                mfWidthOrig = moSettings.fWidth

                mnSelect = nSelect
                ' A drag starts only when the hit found a part; otherwise MouseMove ignores
                ' movement.
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)
                ' The press point in user units is the reference for whole-shape moves.
                mfX = moPCD.XDevToUser(fX,mlScale)
                mfY = moPCD.YDevToUser(fY,mlScale)

                ' First click on an unanchored marker places the apex at the click point and gives
                ' it a default width.
                If Not mbRealSignal Then
                    'This means that this signal wasn't defined by real variables so it
                    'was created with tools thus it will be initially created using tools
                    mbRealSignal = True
                    mfX1 = mfX
                    mfY1 = mfY

                    'Initial width is six pixels
                    If moPCD.XUserToDev(1, mlScale) - moPCD.XUserToDev(0, mlScale) < 6 Then
                        ' When one unit is narrower than 6 pixels, the width becomes as many units
                        ' as span 6 pixels. Example: at 2 pixels per unit it is 3 units.
                        moSettings.fWidth = moPCD.XDevToUser(6, mlScale) - moPCD.XDevToUser(0, mlScale)
                    Else
                        ' Otherwise the base is one unit wide.
                        moSettings.fWidth = 1
                    End If
                End If
                CalcDeviceCoords()

            End If

            MouseDown = (mnSelect <> enuSelect.enuSelectNone)
            ' Going through the property redraws the handles only when the selection state
            ' actually changes.
            Selected = (mnSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Runs only during a drag. It erases the current XOR shape, adjusts geometry for the grabbed
    ''' part, then draws the new shape. Vertex drags edit pixels and call CalcUserCoords; a
    ''' whole-shape drag edits user values and calls CalcDeviceCoords.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sStack As String = String.Empty
        Try

            Dim fNewX As Single = Nothing
            Dim fNewY As Single = Nothing
            Dim fDist As Single
            Dim fHalf As Single

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function
            If Not mbMouseIn Then Exit Function
            MouseMove = True

            ' In XOR mode this redraw erases the shape drawn by the last call.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Mouse point in user units, snapped by the picture's PriceMagnet setting.
            moPCD.PointDevToUser(fX, fY, fNewX, fNewY, moPCD.PriceMagnet, mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1

                    ' The apex is kept at least 6 pixels from the base, on the side the signal
                    ' points to.
                    If SigSign(moSettings.nSignal) < 0 Then
                        If fY < mfDevY2 + 6 Then fY = mfDevY2 + 6
                    Else
                        If fY > mfDevY2 - 6 Then
                            fY = mfDevY2 - 6
                            moPCD.PointDevToUser(fX, fY, fNewX, fNewY, moPCD.PriceMagnet, mlScale)
                        End If
                    End If

                    ' Dragging the apex sets the height; the base width follows from it. Example:
                    ' a 24 pixel height gives 20 pixels, then at least 6.
                    fDist = Math.Abs(mfDevY2 - fY)
                    fHalf = fDist / SIG_RATIO
                    If fHalf < 6 Then fHalf = 6

                    ' The base is recentred under the apex X, which does not move.
                    mfDevY1 = fY
                    mfDevX2 = mfDevX1 - fHalf / 2
                    mfDevX3 = mfDevX1 + fHalf / 2

                    mfY1 = fNewY

                    ' Writes apex, price and width back from the edited pixel vertices.
                    CalcUserCoords()

                Case enuSelect.enuSelectPoint2

                    ' The left corner is kept at least 3 pixels left of the apex.
                    If fX > mfDevX1 - 3 Then
                        fX = mfDevX1 - 3
                        moPCD.PointDevToUser(fX, fY, fNewX, fNewY, moPCD.PriceMagnet, mlScale)
                    End If

                    ' The right corner stays fixed. The apex moves to the new base's middle, and
                    ' the height is the base times SIG_RATIO. Example: right corner 100 and mouse
                    ' 80 give base 20, apex X 90 and height 24.
                    fHalf = Math.Abs(mfDevX3 - fX)
                    fDist = fHalf * SIG_RATIO
                    If fHalf < 6 Then fHalf = 6

                    mfDevX2 = fX
                    mfDevX1 = mfDevX2 + fHalf / 2

                    ' Long signals place the apex above the base in pixel Y (smaller Y); short
                    ' signals place it below.
                    mfDevY1 = mfDevY2 - SigSign(moSettings.nSignal) * fDist

                    CalcUserCoords()

                Case enuSelect.enuSelectPoint3

                    ' Mirror of the left-corner case: the left corner stays fixed and the right
                    ' one is kept at least 3 pixels right of the apex.
                    If fX < mfDevX1 + 3 Then
                        fX = mfDevX1 + 3
                        moPCD.PointDevToUser(fX, fY, fNewX, fNewY, moPCD.PriceMagnet, mlScale)
                    End If

                    fHalf = Math.Abs(fX - mfDevX2)
                    fDist = fHalf * SIG_RATIO
                    If fHalf < 6 Then fHalf = 6

                    mfDevX3 = fX
                    mfDevX1 = mfDevX3 - fHalf / 2

                    mfDevY1 = mfDevY3 - SigSign(moSettings.nSignal) * fDist

                    CalcUserCoords()

                ' The whole shape moves by the mouse movement in user units since the last event;
                ' the width does not change.
                Case enuSelect.enuSelectAll
                    mfX1 += CSng(fNewX - mfX)
                    mfY1 += CSng(fNewY - mfY)
                    CalcDeviceCoords()

            End Select

            ' Stored so the next whole-shape move measures from this point.
            mfX = fNewX
            mfY = fNewY

            ' In XOR mode this draws the shape at its new position.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. It erases the XOR shape, leaves drag mode, rounds the apex X and the width to
    ''' whole units, then redraws with the normal pen. Example: apex 41.6 becomes 42. GraphChange
    ''' fires only when the apex or width differs from the MouseDown values.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sStack As String = String.Empty
        Try

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function
            If Not mbMouseIn Then Exit Function

            ' mbMouseIn is still True here, so this XOR draw removes the drag image before the
            ' mode changes.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            mfX1 = CSng(Math.Round(mfX1))
            moSettings.fWidth = CSng(Math.Round(moSettings.fWidth))

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            If mfX1Orig <> mfX1 Or mfY1Orig <> mfY1 Or mfWidthOrig <> moSettings.fWidth Then
                'GraphChanged has to fire to enable settings to be changed as well
                moPCD.GraphChange(Me)
            End If
            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' True when the saved anchor falls outside the given limits. Date outside dMinX to dMaxX,
    ''' compression not positive, converted X outside fX1 to fX2, or price outside fY1 to fY2 each
    ''' count. It reads the stored settings, not the edited apex, and converts through the passed
    ''' provider.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim sStack As String = String.Empty
        Try

            Dim fX As Single
            With moSettings

                If .dX1 < dMinX Or .dX1 > dMaxX Then
                    IsOutdated = True

                ' A compression of 0 or less is treated as outdated without attempting the date
                ' conversion.
                ElseIf .nCompression <= 0 Then
                    IsOutdated = True

                Else
                    fX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    If fX < fX1 Or fX > fX2 Then
                        IsOutdated = True
                    ElseIf .fY1 < fY1 Or .fY1 > fY2 Then
                        IsOutdated = True
                    Else
                        IsOutdated = False
                    End If
                End If

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Draws a small box centred on each of the three vertices in the background's highlight
    ''' colour. It uses the XOR pen while dragging so the boxes move with the shape. Line style,
    ''' width and draw mode are restored afterwards.
    ''' </summary>
    Private Sub DrawSelection()

        Dim lRGB As Integer
        Dim nTmpDrawMode As enuPCDDrawMode
        Dim nTmpLineStyle As Short
        Dim nTmpLineWidth As Short

        nTmpDrawMode = moPCD.DrawMode
        nTmpLineStyle = CShort(moPCD.LineStyle)
        nTmpLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)

        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1

        lRGB = HighLightColor(moPCD.BackColor)
        moPCD.ForeColor = lRGB
        moPCD.DrawScale = enuScales.enuScaleScreen

        ' Each box spans 3 pixels on each side of its vertex, matching the 3 pixel handle
        ' tolerance in DoSelection.
        moPCD.Line(22, mfDevX1 - 3, mfDevY1 - 3, mfDevX1 + 3, mfDevY1 + 3, 0, lRGB)
        moPCD.Line(22, mfDevX2 - 3, mfDevY2 - 3, mfDevX2 + 3, mfDevY2 + 3, 0, lRGB)
        moPCD.Line(22, mfDevX3 - 3, mfDevY3 - 3, mfDevX3 + 3, mfDevY3 + 3, 0, lRGB)

        moPCD.LineStyle = CType(nTmpLineStyle, enuLineStyle)
        moPCD.LineWidth = nTmpLineWidth
        moPCD.DrawMode = nTmpDrawMode

    End Sub

    ''' <summary>
    ''' Returns the part under pixel point x,y. Vertex boxes are tried first, in order 1, 2, 3, and
    ''' only when bBoxes is set. Then the three edges, with a 4 pixel tolerance, or the interior
    ''' count as the whole shape. An unanchored marker always returns whole shape.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal bBoxes As Boolean) As enuSelect

        Dim nSelect As enuSelect = enuSelect.enuSelectNone

        If Not mbRealSignal Then
            nSelect = enuSelect.enuSelectAll

        Else
            ' Pixel vertices are refreshed so the test matches the current scale and scroll.
            CalcDeviceCoords()

            'Mouse over handle 1
            If bBoxes And (Math.Abs(x - mfDevX1) <= 3 And Math.Abs(y - mfDevY1) <= 3) Then
                nSelect = enuSelect.enuSelectPoint1

                'Mouse over handle 2
            ElseIf bBoxes And (Math.Abs(x - mfDevX2) <= 3 And Math.Abs(y - mfDevY2) <= 3) Then
                nSelect = enuSelect.enuSelectPoint2

                'Mouse over handle 3
            ElseIf bBoxes And (Math.Abs(x - mfDevX3) <= 3 And Math.Abs(y - mfDevY3) <= 3) Then
                nSelect = enuSelect.enuSelectPoint3

                'Mouse over a side or inside the triangle
            ElseIf PointOnSegment(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, 4) Or _
            PointOnSegment(x, y, mfDevX2, mfDevY2, mfDevX3, mfDevY3, 4) Or _
            PointOnSegment(x, y, mfDevX3, mfDevY3, mfDevX1, mfDevY1, 4) Or _
            PointInsideTriangle(x, y, mfDevX1, mfDevY1, mfDevX2, mfDevY2, mfDevX3, mfDevY3) Then

                nSelect = enuSelect.enuSelectAll
            End If
        End If

        'Return the selection
        DoSelection = nSelect

    End Function

    ''' <summary>
    ''' Body fill by signal type: green for long, the palette short colour for short, white for both
    ''' reinforcing kinds. Any other value returns the default Color.
    ''' </summary>
    Private Function GetFillColor(ByVal nSignal As enuSignals) As System.Drawing.Color

        Select Case nSignal
            Case enuSignals.enuSignalsLong
                GetFillColor = ColorTranslator.FromOle(RGB(0, 192, 0))

            Case enuSignals.enuSignalsShort
                GetFillColor = ColorTranslator.FromOle(moPCD.Palette(enuPCDPalette.enuPalSigShort))

            Case enuSignals.enuSignalsReinforcingLong, enuSignals.enuSignalsReinforcingShort
                GetFillColor = System.Drawing.Color.White

        End Select

    End Function

    ''' <summary>
    ''' Polygon edge colour. For long and short it is the background colour with its low 24 bits
    ''' inverted and the top byte kept. Example: background 0x00FFFFFF gives 0x00000000. Reinforcing
    ''' signals use their palette colours.
    ''' </summary>
    Private Function GetLineColor(ByVal nSignal As enuSignals) As System.Drawing.Color

        Dim lRGB As Integer
        Dim lColor As Integer

        Select Case nSignal
            Case enuSignals.enuSignalsLong, enuSignals.enuSignalsShort
                lRGB = moPCD.Palette(enuPCDPalette.enuPalBackground) And &HFF000000
                lColor = moPCD.Palette(enuPCDPalette.enuPalBackground) And &HFFFFFF
                lColor = (Not lColor And &HFFFFFF) Or lRGB
                GetLineColor = ColorTranslator.FromOle(lColor)

            Case enuSignals.enuSignalsReinforcingLong
                GetLineColor = ColorTranslator.FromOle(moPCD.Palette(enuPCDPalette.enuPalSigLong))

            Case enuSignals.enuSignalsReinforcingShort
                GetLineColor = ColorTranslator.FromOle(moPCD.Palette(enuPCDPalette.enuPalSigShort))

        End Select

    End Function

    ''' <summary>
    ''' New markers start selected, so their handles show and IsEmpty stays False until they are
    ''' deselected.
    ''' </summary>
    Public Sub New()

        moSettings = New CDrawSettingsSignal
        mbSelected = True

    End Sub

    ''' <summary>
    ''' Builds the pixel vertices from apex and width. It does nothing when the width, apex X or
    ''' price is zero, leaving the previous vertices in place.
    ''' </summary>
    Private Sub CalcDeviceCoords()

        Dim fDist As Single
        Dim fHalf As Single

        If (moSettings.fWidth = 0) Or (mfX1 = 0) Or (mfY1 = 0) Then Exit Sub

        'Set the pixel-coordinates
        mfDevX1 = moPCD.XUserToDev(mfX1, mlScale)
        mfDevY1 = moPCD.YUserToDev(mfY1, mlScale)

        ' Width in pixels is measured from user 0 so that only the span is converted, not a
        ' position.
        fHalf = moPCD.XUserToDev(moSettings.fWidth, mlScale) - moPCD.XUserToDev(0, mlScale)
        fDist = fHalf * SIG_RATIO

        ' Example: a 10 pixel base gives a 12 pixel height, corners at apex X minus 5 and plus 5,
        ' and for a long signal the base Y is apex Y plus 12.
        mfDevX2 = mfDevX1 - fHalf / 2
        mfDevX3 = mfDevX1 + fHalf / 2
        mfDevY2 = mfDevY1 + SigSign(moSettings.nSignal) * fDist
        mfDevY3 = mfDevY2

    End Sub

    ''' <summary>
    ''' Inverse of CalcDeviceCoords. It reads the apex from pixel vertex 1 and the width from the
    ''' distance between the two base corners. It does nothing while apex X or Y is zero.
    ''' </summary>
    Private Sub CalcUserCoords()

        If mfDevX1 = 0 Or mfDevY1 = 0 Then Exit Sub

        'Store the user coordinates
        mfX1 = moPCD.XDevToUser(mfDevX1, mlScale)
        mfY1 = moPCD.YDevToUser(mfDevY1, mlScale)
        moSettings.fWidth = Math.Abs(moPCD.XDevToUser(mfDevX3, mlScale) - moPCD.XDevToUser(mfDevX2, mlScale))

    End Sub

    ''' <summary>
    ''' +1 for long and reinforcing long signals, -1 for every other value. It sets the side of the
    ''' apex the base lies on.
    ''' </summary>
    Private Function SigSign(ByVal nSignal As enuSignals) As Single
        SigSign = CSng(IIf(nSignal = enuSignals.enuSignalsLong Or nSignal = enuSignals.enuSignalsReinforcingLong, 1, -1))
    End Function

End Class
