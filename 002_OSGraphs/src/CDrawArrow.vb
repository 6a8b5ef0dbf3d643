' Implements a chart drawing object: a line with an arrowhead at its second point, which the user
' places, selects and drags with the mouse, and which is saved as dates and prices. The endpoints
' live in user coordinates. CalculatePoints derives the arrowhead wings in device pixels, Draw
' renders the shaft and the wings, and DoSelection hit-tests the endpoints, the shaft and the
' wings. All drawing uses the not-XOR pen, so MouseMove and MouseUp call Draw once to erase the
' old image, change the coordinates, and call Draw again. SetSettings and Initialize may run in
' either order; whichever of them sees both a data provider and stored dates converts the dates
' into X positions.
Option Strict On
Option Explicit On

Imports ELDELIN
Imports OSUtility
Imports System.Diagnostics
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass exposes the public members to COM clients under fixed class and interface identifiers.
''' </summary>
<Microsoft.VisualBasic.ComClass("02AB3907-DD0B-462E-91FD-7B5CA1A7614B", "D909BFF8-29BB-4C0F-A0B8-65B4923476B4")> _
Public Class CDrawArrow
Inherits CGraphBase

#Region "Constants"
    ''' <summary>
    ''' Length in device pixels of each arrowhead wing. CalculatePoints uses the literal 25, which
    ''' equals this value.
    ''' </summary>
    Const ARROW_LEN As Integer = 25
    ''' <summary>
    ''' Angle between each wing and the shaft: 20 degrees in radians, about 0.349.
    ''' </summary>
    Const ARROW_ANGLE As Single = CSng(Math.PI / 180) * 20

#End Region

#Region "Enums"
    ''' <summary>
    ''' Which part of the arrow a left-button drag moves: one endpoint, the whole arrow, or nothing.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2
        enuSelectAll
    End Enum

#End Region

#Region "Member Declerations"
    ''' <summary>
    ''' Every draw and every coordinate conversion goes through this picture. Draw, the mouse
    ''' handlers and Delete do nothing while it is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Part being dragged. MouseDown sets it from DoSelection and MouseUp resets it to None.
    ''' MouseMove reads it to choose which coordinates change.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Whether the endpoint markers are shown. Draw redraws the markers whenever this is set.
    ''' </summary>
    Private mbSelected As Boolean 'Default: False
    ''' <summary>
    ''' False until the arrow is placed by a first left click, or restored from settings with both
    ''' dates set. While it is False, DoSelection reports Point2 for any point. It is persisted as
    ''' nRealLine.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True while a left-button drag that hit the arrow is in progress. MouseMove and MouseUp do
    ''' nothing otherwise.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Persisted state: appearance, tag, timeframe, and the date and price form of the endpoints.
    ''' </summary>
    Private moSettings As CDrawSettingsArrow

    ''' <summary>
    ''' Endpoints in user coordinates. X is in the units that XDevToUser produces and
    ''' ConvertTBOToDate takes; Y is the price. Point 2 carries the arrowhead.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    ''' <summary>
    ''' Snapshot taken at a left MouseDown. MouseUp compares against it so that GraphChange is
    ''' raised only when something moved.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single

    ''' <summary>
    ''' Last mouse position in user coordinates. It is the anchor from which whole-arrow moves
    ''' measure their delta.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    ''' <summary>
    ''' Last plot area passed to Draw or MouseDown. The redraws in MouseMove and MouseUp reuse it
    ''' because they receive no area of their own.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Arrowhead points in device pixels from the last CalculatePoints call: 2 is the tip (point
    ''' 2), and 1 and 3 are the wing ends. DoSelection hit-tests the wings with these cached values,
    ''' so they reflect the most recent Draw.
    ''' </summary>
    Private mfDevTX1 As Single
    Private mfDevTX2 As Single
    Private mfDevTX3 As Single
    Private mfDevTY1 As Single
    Private mfDevTY2 As Single
    Private mfDevTY3 As Single

#End Region

#Region "Methods"
    ''' <summary>
    ''' Renders the shaft and the arrowhead. A second call with unchanged coordinates erases what
    ''' the first call drew. The last two parameters are not read here.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNativePrefix As String = String.Empty
        Dim ePCDDrawMode As enuPCDDrawMode
        Dim eLineStyle As enuLineStyle
        Dim fX(2) As Single
        Dim fY(2) As Single

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' The markers are toggled before the zero-length check. This keeps an erase/redraw
            ' pair toggling them in step even when both endpoints coincide, as they do right after
            ' the first click places the arrow.
            If mbSelected Then DrawSelection()

            ' Equal endpoints give the arrowhead no direction, so nothing else is drawn.
            If mfX1 = mfX2 And mfY1 = mfY2 Then Exit Sub

            ePCDDrawMode = moPCD.DrawMode
            eLineStyle = CType(moSettings.lLineStyle, enuLineStyle)
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNotXorPen, enuPCDDrawMode.enuDrawNotXorPen), enuPCDDrawMode)
            ' With DrawScale set, Line and PolyLine take user coordinates, which is why the
            ' arrowhead points are converted back below. DrawScale is reset to 0 afterwards.
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = eLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)

            ' The arrowhead is computed in device pixels so that the wings keep a fixed pixel
            ' length and angle whatever the axis scaling.
            CalculatePoints()

            ' The order wing 1, tip, wing 3 makes the three-point polyline trace a V with its apex
            ' at the tip.
            fX(2) = mfDevTX3
            fX(1) = mfDevTX2
            fX(0) = mfDevTX1

            fY(2) = mfDevTY3
            fY(1) = mfDevTY2
            fY(0) = mfDevTY1

            For j As Integer = 0 To 2
                fX(j) = moPCD.XDevToUser(fX(j), mlScale)
                fY(j) = moPCD.YDevToUser(fY(j), mlScale)
            Next

            moPCD.Line(0, mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)
            moPCD.PolyLine(fX, fY, 3, moSettings.lColor)

            moPCD.DrawScale = 0
            moPCD.DrawMode = ePCDDrawMode

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Sub

    ''' <summary>
    ''' Property ids are shared with SetProperties: 100 to 102 are appearance, 103 and 104 the
    ''' endpoint X values as dates, 105 and 106 the endpoint prices, 107 the tag, and the negative
    ''' ids timeframe and metadata. Id 108 always returns False, and unknown ids return 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sNativePrefix As String = String.Empty

        Try
            Select Case nPropId
                Case 100
                    Return moSettings.lLineStyle
                Case 101
                    Return moSettings.lLineWidth
                Case 102
                    Return moSettings.lColor
                Case 103
                    ' Without a data provider no conversion is possible, so the current time is
                    ' returned instead.
                    If moDP Is Nothing Then
                        Return Now()
                    Else
                        Return ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case 104
                    If moDP Is Nothing Then
                        Return Now()
                    Else
                        Return ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case 105
                    Return mfY1
                Case 106
                    Return mfY2
                Case 107
                    Return moSettings.lTag
                Case -9996
                    Return moSettings.GraphType
                Case -9999
                    Return moSettings.nChartZone
                Case -9998
                    Return moSettings.nPeriod
                Case -9997
                    Return moSettings.nCompression
                Case -9993
                    Return moSettings.sTPExchange
                Case -9992
                    Return moSettings.bShowAcrossTimeframes
                Case 108
                    Return False
            End Select

            Return 0

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            ' After logging, the function returns Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Serializes the arrow, or returns Nothing when IsEmpty is true. Dates are refreshed from X
    ''' only when the data provider shows the stored periodicity and compression, because the
    ''' conversion uses the stored timeframe. Otherwise the dates already in moSettings are kept.
    ''' Prices are copied whenever a data provider is bound.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sNativePrefix As String = String.Empty

        Try
            If IsEmpty Then
                Return Nothing
            End If

            If Not moDP Is Nothing Then
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' CByte(True) is 255 and CByte(False) is 0. SetSettings treats any nonzero value as
            ' placed.
            moSettings.nRealLine = CByte(mbRealLine)

            Return moSettings.WriteToBinary

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same value as property id 107.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sNativePrefix As String = String.Empty

        Try
            Return moSettings.lTag

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Binds the picture and the data provider. An arrow that is not yet placed takes its
    ''' appearance from the picture's defaults for its graph type, or only its colour from the
    ''' palette, and takes its timeframe from the data provider. A placed arrow has its stored dates
    ''' converted to X here, which covers the case where SetSettings ran before a data provider
    ''' existed.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sNativePrefix As String = String.Empty
        Dim vSetting As Object

        Try
            moDP = oDP
            moPCD = oPicture

            ' moPCD is still stored, but neither branch below can run without a data provider.
            If moDP Is Nothing Then Exit Sub

            If Not mbRealLine Then
                'If No Real Line is drawn
                '    Get Default Settings from Picture class or IOPicture.dll
                '    If Default Settings are not found use hardcoded default
                If moPCD.GetDefaultSettings(moSettings.GraphType, vSetting) Then
                    Dim aSettings As Byte() = DirectCast(vSetting, Byte())
                    SetDefaultSettings(aSettings)
                    vSetting = aSettings
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' A zero OLE Automation date marks an unset endpoint. If either date is unset,
                ' mbRealLine is cleared and the next left MouseDown places the arrow anew.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when a data provider is bound, the arrow is not selected, and either X value is 0
    ''' or less or the endpoints coincide. For example, X1 = 0 with X2 = 5 counts as empty. With no
    ''' data provider this is False, so GetSettings still serializes.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNativePrefix As String = String.Empty

            Try
                Return (Not moDP Is Nothing) And (Not mbSelected) And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports False whatever arguments it receives.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim sNativePrefix As String = String.Empty

        Try
            Return False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Hit-tests the click and, when bit 1 of nButton is set, starts a drag of the part that was
    ''' hit. For any button, the return value and Selected both become whether anything was hit.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativePrefix As String = String.Empty

        Try
            ' The area is stored before the null check so that later redraws from MouseMove and
            ' MouseUp have it.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' A drag that is still open is finished first, so its position is rounded and reported
            ' before a new drag begins.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            Dim enuSel As enuSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            If (nButton And 1) <> 0 Then
                ' This snapshot is what MouseUp compares against to decide whether to raise
                ' GraphChange.
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2

                mnSelect = enuSel
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)

                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                ' On first placement both endpoints start at the click. DoSelection ran above
                ' while mbRealLine was still False and returned Point2, so the drag stretches
                ' point 2, with the arrowhead, away from the click.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            MouseDown = (enuSel <> enuSelect.enuSelectNone)

            ' Assigned through the property setter, so the markers toggle only when the selection
            ' state actually changes.
            Selected = (enuSel <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' During a drag, erases the arrow, moves the dragged part to the mouse and draws the arrow
    ''' again. Returns True while a drag is active.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativePrefix As String = String.Empty
        Dim bMagnet As Boolean
        Dim fDevX As Single
        Dim fDevY As Single

        Try
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            MouseMove = True

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' The price magnet applies only when dragging a single endpoint, not when moving the
            ' whole arrow.
            bMagnet = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)

            ' PointDevToUser writes into fDevX and fDevY. Despite their names, these hold user
            ' coordinates, in the same space as mfX and mfY.
            moPCD.PointDevToUser(fX, fY, fDevX, fDevY, bMagnet, mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fDevX
                    mfY1 = fDevY
                Case enuSelect.enuSelectPoint2
                    mfX2 = fDevX
                    mfY2 = fDevY
                ' A whole-arrow move adds the mouse delta since the previous event to both points.
                ' For example, mfX = 10 and fDevX = 12 shift both X values by +2.
                Case enuSelect.enuSelectAll
                    mfX1 = mfX1 + (fDevX - mfX)
                    mfY1 = mfY1 + (fDevY - mfY)
                    mfX2 = mfX2 + (fDevX - mfX)
                    mfY2 = mfY2 + (fDevY - mfY)
            End Select

            ' The anchor advances so that the next event's delta is measured from here.
            mfX = fDevX
            mfY = fDevY

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. It erases the arrow, snaps both X values to whole numbers, redraws, and raises
    ''' GraphChange if any coordinate differs from the MouseDown snapshot.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativePrefix As String = String.Empty

        Try
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mbMouseIn = False

            ' Math.Round rounds halves to even: 12.6 becomes 13 and 12.5 becomes 12. The Y prices
            ' are left unrounded.
            mfX1 = CSng(Math.Round(mfX1))
            mfX2 = CSng(Math.Round(mfX2))

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mnSelect = enuSelect.enuSelectNone

            ' The comparison happens after rounding, so a drag that snaps back to its start raises
            ' no change.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If

            MouseUp = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives "CDrawArrow: " followed by the data provider's symbol when one is bound.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativePrefix As String = String.Empty

            Try
                Dim sName As String

                sName = "CDrawArrow: "
                If Not moDP Is Nothing Then sName = sName & moDP.Symbol

                Return sName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
            End Try
        End Get
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Dim sNativePrefix As String = String.Empty

            Try
                ' Reports mbSelected, the value last set, also after MouseUp ends a drag.
                Return mbSelected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' DrawSelection toggles the markers with the not-XOR pen, so it runs only on a real
            ' change. Setting True twice would otherwise erase the markers.
            Dim bRedraw As Boolean

            bRedraw = (mbSelected <> Value)

            mbSelected = Value

            If bRedraw Then DrawSelection()
        End Set
    End Property

    ''' <summary>
    ''' Property ids match GetProperties. Only id -9992 notifies the picture, and only when a
    ''' picture is bound.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
        Dim sNativePrefix As String = String.Empty
        Dim bGraphChange As Boolean

        Try
            Select Case nPropId
                Case 100
                    moSettings.lLineStyle = CInt(Value)
                Case 101
                    moSettings.lLineWidth = CInt(Value)
                Case 102
                    moSettings.lColor = CInt(Value)
                Case 103
                    ' Without a data provider the date cannot be converted, so the value is
                    ' dropped.
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case 104
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case 105
                    mfY1 = CSng(Value)
                Case 106
                    mfY2 = CSng(Value)
                Case 107
                    moSettings.lTag = CInt(Value)
                Case -9996
                    moSettings.GraphType = CType(CInt(Value), enuGraphType)
                Case -9999
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)
                Case -9998
                    moSettings.nPeriod = CType(Value, enuPeriodicity)
                Case -9997
                    moSettings.nCompression = CShort(Value)
                Case -9993
                    moSettings.sTPExchange = CStr(Value)
                Case -9992
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bGraphChange = True
                ' These ids, like unknown ids, are accepted without effect.
                Case 108, -9995, -9994
                    'Do nothing
            End Select

            If bGraphChange And Not moPCD Is Nothing Then
                moPCD.GraphChange(Me)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads stored settings. X and Y are set only when the arrow is placed, a data provider is
    ''' bound and both dates are set. Otherwise they keep their values until Initialize converts the
    ''' dates.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)
        Dim sNativePrefix As String = String.Empty

        Try
            moSettings.LoadFromBinary(oValue)
            mbRealLine = (moSettings.nRealLine <> 0)

            If mbRealLine And Not moDP Is Nothing And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Sub

    Public Overrides Sub SetTag(ByVal oValue As Object)
        Dim sNativePrefix As String = String.Empty

        Try
            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports the arrow graph type.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sNativePrefix As String = String.Empty

            Try
                Return enuGraphType.enuGraphTypeArrow

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the point lies on the shaft or a wing. Passing bBoxes as False skips the
    ''' endpoint grab boxes. Nothing is removed here. With no placed arrow, DoSelection returns
    ''' Point2, so this returns True.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativePrefix As String = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Dim enuSel As enuSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (enuSel <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows the settings dialog modally for this object and returns the form's SettingsChanged
    ''' flag. The Using block disposes the form afterwards.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim sNativePrefix As String = String.Empty

        Try
            Using oForm As New frmTrendLineSet
                oForm.Initialize(Me, moPCD)
                oForm.Text = TL("Arrow Settings")
                oForm.ShowDialog()
                DoSettings = oForm.SettingsChanged
            End Using

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativePrefix)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf + sNativePrefix, False)
        End Try
    End Function

    ''' <summary>
    ''' Draws a marker at each endpoint, spanning 3 device pixels either side of the point, which
    ''' matches the 3-pixel grab tolerance in DoSelection. It uses the not-XOR pen, so each call
    ''' toggles the markers on or off.
    ''' </summary>
    Private Sub DrawSelection()
        Dim fDevX1 As Single
        Dim fDevY1 As Single
        Dim fDevX2 As Single
        Dim fDevY2 As Single
        Dim enePCDDrawMode As enuPCDDrawMode
        Dim eLineStyle As enuLineStyle
        Dim nLineWidth As Short

        ' Endpoints are converted to device pixels because DrawScale is set to 0 below, which
        ' makes the Line calls take device coordinates.
        fDevX1 = moPCD.XUserToDev(mfX1, mlScale)
        fDevY1 = moPCD.YUserToDev(mfY1, mlScale)
        fDevX2 = moPCD.XUserToDev(mfX2, mlScale)
        fDevY2 = moPCD.YUserToDev(mfY2, mlScale)

        enePCDDrawMode = moPCD.DrawMode
        eLineStyle = moPCD.LineStyle
        nLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNotXorPen, enuPCDDrawMode.enuDrawNotXorPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0

        moPCD.Line(22, fDevX1 - 3, fDevY1 - 3, fDevX1 + 3, fDevY1 + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.Line(22, fDevX2 - 3, fDevY2 - 3, fDevX2 + 3, fDevY2 + 3, 0, HighLightColor(moPCD.BackColor))

        ' Line style, width and draw mode are put back as they were before the markers were drawn.
        moPCD.LineStyle = eLineStyle
        moPCD.LineWidth = nLineWidth
        moPCD.DrawMode = enePCDDrawMode
    End Sub

    ''' <summary>
    ''' Copies only the colour, line style, line width and the across-timeframes flag from the
    ''' defaults. Positions, timeframe and tag are left untouched.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings As Byte())
        Dim oTempSettings As New CDrawSettingsArrow()
        oTempSettings.LoadFromBinary(abySettings)

        With moSettings
            .lColor = oTempSettings.lColor
            .lLineStyle = oTempSettings.lLineStyle
            .lLineWidth = oTempSettings.lLineWidth
            .bShowAcrossTimeframes = oTempSettings.bShowAcrossTimeframes
        End With
    End Sub

    ''' <summary>
    ''' Returns the part of the arrow at a device point, checking point 1, then point 2, then the
    ''' shaft or either wing. Returns None outside the plot area or when nothing is hit.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fDevX1 As Single
        Dim fDevY1 As Single
        Dim fDevX2 As Single
        Dim fDevY2 As Single
        Dim fLx1 As Single
        Dim fLy1 As Single
        Dim fLx2 As Single
        Dim fLy2 As Single

        DoSelection = enuSelect.enuSelectNone

        ' Before placement every point reports Point2, which makes the first MouseDown drag the
        ' second endpoint.
        If Not mbRealLine Then
            Return enuSelect.enuSelectPoint2
        End If

        fDevX1 = moPCD.XUserToDev(mfX1, mlScale)
        fDevY1 = moPCD.YUserToDev(mfY1, mlScale)
        fDevX2 = moPCD.XUserToDev(mfX2, mlScale)
        fDevY2 = moPCD.YUserToDev(mfY2, mlScale)

        'Calculate selection area rectangle coordinates
        fLx1 = fOri_X
        fLy1 = fOri_Y
        ' Min and Max allow a negative width or height. For example, fOri_X = 100 with fWidth =
        ' -50 accepts x from 50 to 100.
        fLx2 = fOri_X + fWidth
        fLy2 = fOri_Y + fHeight

        If (x >= Math.Min(fLx1, fLx2) And x <= Math.Max(fLx1, fLx2)) And (y >= Math.Min(fLy1, fLy2) And y <= Math.Max(fLy1, fLy2)) Then
            ' Endpoint grabs use a 3-pixel box in both axes. When the two endpoints lie within 3
            ' pixels of each other, point 1 wins.
            If bBoxes And Math.Abs(x - fDevX1) <= 3 And Math.Abs(y - fDevY1) <= 3 Then
                Return enuSelect.enuSelectPoint1
            ElseIf bBoxes And Math.Abs(x - fDevX2) <= 3 And Math.Abs(y - fDevY2) <= 3 Then
                Return enuSelect.enuSelectPoint2
            ElseIf PointOnSegment(x, y, fDevX1, fDevY1, fDevX2, fDevY2, 4) _
                OrElse PointOnSegment(x, y, mfDevTX1, mfDevTY1, mfDevTX2, mfDevTY2, 4) _
                OrElse PointOnSegment(x, y, mfDevTX3, mfDevTY3, mfDevTX2, mfDevTY2, 4) Then
                ' The shaft and both wings are tested with a tolerance of 4. The wing points are
                ' the ones cached by the last CalculatePoints, that is, by the last Draw.
                Return enuSelect.enuSelectAll
            Else
            End If
        End If
    End Function
    ''' <summary>
    ''' Computes the arrowhead in device pixels. The tip is point 2, and each wing is 25 pixels long
    ''' at ARROW_ANGLE from the shaft, pointing back toward point 1. The results go into the mfDevT
    ''' fields for Draw and DoSelection.
    ''' </summary>
    Private Sub CalculatePoints()
        Dim fOriX1 As Single
        Dim fOriY1 As Single
        Dim fOriX2 As Single
        Dim fOriY2 As Single
        Dim fAlpha As Single
        Dim fNewAngleX As Single
        Dim fNewAngleY As Single

        fOriX1 = moPCD.XUserToDev(mfX1, mlScale)
        fOriX2 = moPCD.XUserToDev(mfX2, mlScale)
        fOriY1 = moPCD.YUserToDev(mfY1, mlScale)
        fOriY2 = moPCD.YUserToDev(mfY2, mlScale)

        ' fAlpha is the shaft's angle to the horizontal, from 0 to pi/2. A vertical shaft gives an
        ' infinite quotient, and Atan of that is pi/2.
        fAlpha = CSng(Math.Abs(CDbl(Math.Atan((fOriY2 - fOriY1) / (fOriX2 - fOriX1)))))

        mfDevTX2 = fOriX2
        mfDevTY2 = fOriY2

        ' Each quadrant branch picks the signs that aim the wings back toward point 1. The labels
        ' treat a smaller device Y as north. Example for a 45-degree shaft: both angles are 25
        ' degrees, giving wing 1 at (X2 - 22.66, Y2 + 10.57) and wing 3 at (X2 - 10.57, Y2 +
        ' 22.66).
        If fOriX1 <= fOriX2 AndAlso fOriY1 > fOriY2 Then 'NE
            fNewAngleY = CSng(Math.PI / 2 - fAlpha - ARROW_ANGLE)
            fNewAngleX = fAlpha - ARROW_ANGLE

            mfDevTX1 = CSng(fOriX2 - Math.Cos(fNewAngleX) * 25)
            mfDevTY1 = CSng(fOriY2 + Math.Sin(fNewAngleX) * 25)

            mfDevTX3 = CSng(fOriX2 - Math.Sin(fNewAngleY) * 25)
            mfDevTY3 = CSng(fOriY2 + Math.Cos(fNewAngleY) * 25)
        ElseIf fOriX1 > fOriX2 AndAlso fOriY1 >= fOriY2 Then 'NW
            fNewAngleX = CSng(Math.PI / 2 - fAlpha - ARROW_ANGLE)
            fNewAngleY = fAlpha - ARROW_ANGLE

            mfDevTX1 = CSng(fOriX2 + Math.Sin(fNewAngleX) * 25)
            mfDevTY1 = CSng(fOriY2 + Math.Cos(fNewAngleX) * 25)

            mfDevTX3 = CSng(fOriX2 + Math.Cos(fNewAngleY) * 25)
            mfDevTY3 = CSng(fOriY2 + Math.Sin(fNewAngleY) * 25)
        ElseIf fOriX1 > fOriX2 AndAlso fOriY1 < fOriY2 Then 'SW
            fNewAngleY = CSng(Math.PI / 2 - fAlpha - ARROW_ANGLE)
            fNewAngleX = fAlpha - ARROW_ANGLE

            mfDevTX1 = CSng(fOriX2 + Math.Cos(fNewAngleX) * 25)
            mfDevTY1 = CSng(fOriY2 - Math.Sin(fNewAngleX) * 25)

            mfDevTX3 = CSng(fOriX2 + Math.Sin(fNewAngleY) * 25)
            mfDevTY3 = CSng(fOriY2 - Math.Cos(fNewAngleY) * 25)
        Else 'SE
            ' A horizontal left-to-right shaft (equal Y) lands here with fAlpha = 0. The angles 70
            ' and -20 degrees put wing 1 at (X2 - 23.49, Y2 - 8.55) and wing 3 at (X2 - 23.49, Y2
            ' + 8.55).
            fNewAngleY = CSng(Math.PI / 2 - fAlpha - ARROW_ANGLE)
            fNewAngleX = fAlpha - ARROW_ANGLE

            mfDevTX1 = CSng(fOriX2 - Math.Sin(fNewAngleY) * 25)
            mfDevTY1 = CSng(fOriY2 - Math.Cos(fNewAngleY) * 25)

            mfDevTX3 = CSng(fOriX2 - Math.Cos(fNewAngleX) * 25)
            mfDevTY3 = CSng(fOriY2 - Math.Sin(fNewAngleX) * 25)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Every member dereferences moSettings without a null check, so it is created here at
    ''' construction.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsArrow
    End Sub

End Class
