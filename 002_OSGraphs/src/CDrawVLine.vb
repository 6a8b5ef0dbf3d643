' Implements a vertical-line chart drawing as a CGraphBase subclass, with one anchor (mfX1, mfY1)
' in user units, where X is a bar position converted to and from dates with ConvertDateToTBO and
' ConvertTBOToDate. The host calls Initialize with the picture and data provider and may restore
' state through SetSettings before or after it. GetSettings later writes dates and a placed flag
' back into a CDrawSettingsVLine blob. Mouse handling runs MouseDown, MouseMove and MouseUp in
' that order; while a drag is active, the line and selection box are drawn with an XOR pen, so
' each move draws twice, once to erase the old image and once to paint the new one. The first left
' click on an unplaced line places it, and later clicks hit-test the box or the line to move
' either the anchor point or the whole line.
Option Explicit On
Option Infer Off
Imports System.Math
Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSUtility.modGraphUtils

Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the class to COM with the given class and interface GUIDs.
''' </summary>
<ComClass("1A28706C-6A77-41F3-92CD-886079877E35", "AE0B8143-F5D5-4B76-816E-EAEDC870E059")> _
Public Class CDrawVLine
    Inherits CGraphBase

    ''' <summary>
    ''' Drag mode chosen by DoSelection. Point1 moves the anchor to the cursor, and All shifts the
    ''' anchor by the cursor's travel.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectAll = 2
    End Enum

    ''' <summary>
    ''' Drawing surface that also converts between device pixels and user units and is told about
    ''' changes through GraphChange.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Drag mode set on a left MouseDown and reset on MouseUp; MouseMove branches on it.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Whether the selection box is shown; changed through the Selected setter.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' True once the line has been placed, either by the first left click or by restored settings.
    ''' While it is False, DoSelection treats any click as a hit on point 1.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True during a drag. It switches Draw and DrawSelection to the XOR pen, so painting the same
    ''' image twice removes it.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Persisted style, timeframe and position. It is created in New, so members can use it before
    ''' Initialize.
    ''' </summary>
    Private moSettings As CDrawSettingsVLine

    ''' <summary>
    ''' Anchor in user units, where X is a bar position from ConvertDateToTBO. Only X decides where
    ''' the line is drawn, and Y places the selection box.
    ''' </summary>
    Private mfX1 As Single
    Private mfY1 As Single

    ''' <summary>
    ''' Anchor at the start of a left-button press. MouseUp compares the anchor against it to decide
    ''' whether to raise GraphChange.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfY1Orig As Single

    ''' <summary>
    ''' Last cursor position in user units. In a whole-line drag, each move adds the difference from
    ''' this position to the anchor.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single

    ''' <summary>
    ''' Viewport kept from the last Draw or MouseDown. MouseMove and MouseUp redraw with these
    ''' stored values rather than their own arguments.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Paints the selection box if selected, then the line itself, and leaves the surface's draw
    ''' mode as it found it.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, _
        ByVal fOri_Y As Single, _
        ByVal fWidth As Single, _
        ByVal fHeight As Single, _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer)
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            ' With no surface, no data provider or no records there is nothing to convert or
            ' paint.
            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            ' Kept so the mouse handlers can redraw with the same viewport.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' DrawSelection sets and restores its own pen, so it runs before this method saves the
            ' draw mode.
            If mbSelected Then
                DrawSelection()
            End If

            Dim nDrawMode As enuPCDDrawMode
            Dim nLineStyle As enuLineStyle
            Dim fY2 As Single

            nDrawMode = moPCD.DrawMode
            nLineStyle = CType(moSettings.lLineStyle, enuLineStyle)

            ' XOR while dragging, so the next identical Draw erases this one; copy pen otherwise.
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)

            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)
            ' The segment runs at X = mfX1 from user Y 0 to the user value of device row 10; mfY1
            ' takes no part in the line.
            fY2 = moPCD.YDevToUser(10, mlScale)
            moPCD.Line(0, mfX1, 0, mfX1, fY2, 0, moSettings.lColor)
            ' DrawScale goes back to 0, which DrawSelection also uses, and the caller's draw mode
            ' is restored.
            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a property id to a value from the settings or the anchor. Unknown ids give 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            Select Case nPropId
                Case enuGraphProperties.enuLineStyle
                    GetProperties = moSettings.lLineStyle
                Case enuGraphProperties.enuLineWidth
                    GetProperties = moSettings.lLineWidth
                Case enuGraphProperties.enuColor
                    GetProperties = moSettings.lColor

                ' Reports the anchor's bar position as a date in the stored period and
                ' compression. With no data provider, the current time is returned instead.
                Case enuGraphProperties.enuX1
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, _
                                                         moDP, _
                                                         moSettings.bShowAcrossTimeframes, _
                                                         moSettings.nPeriod, _
                                                         moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If

                ' A vertical line has one X, so X2 reports the same date as X1.
                Case enuGraphProperties.enuX2
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, _
                                                         moDP, _
                                                         moSettings.bShowAcrossTimeframes, _
                                                         moSettings.nPeriod, _
                                                         moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If

                Case enuGraphProperties.enuY1
                    GetProperties = mfY1

                ' Likewise, Y2 reports the single anchor Y.
                Case enuGraphProperties.enuY2
                    GetProperties = mfY1
                Case enuGraphProperties.enuTAG
                    GetProperties = moSettings.lTag

                Case enuGraphProperties.enuGraphType : GetProperties = moSettings.GraphType

                Case enuGraphProperties.enuChartZone : GetProperties = moSettings.nChartZone
                Case enuGraphProperties.enuPeriod : GetProperties = moSettings.nPeriod
                Case enuGraphProperties.enuCompression : GetProperties = moSettings.nCompression
                Case enuGraphProperties.enuTPExchange : GetProperties = moSettings.sTPExchange
                Case enuGraphProperties.enuShowAcrossTimeframes : GetProperties = moSettings.bShowAcrossTimeframes

                ' Always False for this graph.
                Case enuGraphProperties.enuShowFullLine
                    GetProperties = False

                Case Else
                    GetProperties = 0
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Serializes the settings after copying the current position into them. An empty line yields
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If Not moDP Is Nothing Then
                ' Dates are refreshed only when the chart shows the period and compression stored
                ' with the line. In any other timeframe the stored dates are kept, so viewing the
                ' line there does not change its saved time.
                If moDP.Periodicity = moSettings.nPeriod AndAlso _
                    moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, _
                                                      moDP, _
                                                      moSettings.bShowAcrossTimeframes, _
                                                      moSettings.nPeriod, _
                                                      moSettings.nCompression)
                    ' dX2 mirrors dX1 because Initialize and SetSettings only restore the position
                    ' when both dates are set.
                    moSettings.dX2 = ConvertTBOToDate(mfX1, _
                                                      moDP, _
                                                      moSettings.bShowAcrossTimeframes, _
                                                      moSettings.nPeriod, _
                                                      moSettings.nCompression)
                End If
                ' Y is written whenever a data provider exists, even when the dates were left as
                ' stored.
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY1
            End If
            ' SetSettings reads this flag back with CBool, so any nonzero byte means placed.
            moSettings.nRealLine = CByte(mbRealLine)
            GetSettings = moSettings.WriteToBinary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the tag held in the settings, as written by SetTag or SetProperties.
    ''' </summary>
    Public Overrides Function GetTag() As Object
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            GetTag = moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Binds the surface and data provider, then either prepares an unplaced line or turns a
    ''' restored date into a bar position for this data provider.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
Dim sNativeErrInfo As String
Dim abySettings As Object

        sNativeErrInfo = String.Empty

        Try
            moDP = oDP
            moPCD = oPicture

            ' Without a data provider the surface is still stored, but the line state is left
            ' untouched.
            If moDP Is Nothing Then Exit Sub

            ' An unplaced line takes style from the picture's defaults for this graph type when
            ' they exist, and otherwise only the palette's line color. It also records the current
            ' timeframe, so the dates saved later match it.
            If Not mbRealLine Then
                If moPCD.GetDefaultSettings(moSettings.GraphType, abySettings) Then
                    SetDefaultSettings(abySettings)
                Else
                    moSettings.lColor = CInt(moPCD.Palette(enuPCDPalette.enuPalGraphLine))
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' Handles settings restored before a data provider existed. Stored dates equal to
                ' 12/30/1899 count as unset and turn the line back into an unplaced one, so the
                ' next left click places it.
                If (moSettings.dX1 <> #12/30/1899#) And (moSettings.dX2 <> #12/30/1899#) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, _
                                            moDP, _
                                            moSettings.bShowAcrossTimeframes, _
                                            CInt(moSettings.nPeriod), _
                                            moSettings.nCompression)
                    mfY1 = moSettings.fY1
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Empty when a data provider is set, the line is not selected and its bar position is at or
    ''' below 0. With no data provider it is never empty. For example, moDP set, mbSelected False
    ''' and mfX1 = 0 gives True.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
Dim sNativeErrInfo As String

            sNativeErrInfo = String.Empty

            Try
                IsEmpty = Not moDP Is Nothing And (Not mbSelected And mfX1 <= 0)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False for every input.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            IsOutdated = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Starts a possible drag: it hit-tests the click, and on a left button records the anchor
    ''' snapshot and cursor position, placing the line on the first click.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            ' Stored before the null checks, so later redraws use this viewport.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then
                Exit Function
            End If

            ' A drag that never got its MouseUp is finished first. MouseUp does nothing unless
            ' mbMouseIn is still True, so the flag is cleared only after the call.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            Dim nSelect As enuSelect


            ' Hit-test with the box enabled. Before the line is placed, the result is always
            ' Point1.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            If (nButton And enuMouseButtons.enuLeftButton) Then

                ' Snapshot for the change test in MouseUp.
                mfX1Orig = mfX1
                mfY1Orig = mfY1

                mnSelect = nSelect
                ' Only a hit starts a drag.
                mbMouseIn = mnSelect <> enuSelect.enuSelectNone

                ' Anchor for whole-line moves in MouseMove.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                ' The first left click places the line at the cursor, and in Point1 mode the
                ' following moves make it follow the cursor.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfY1 = mfY
                End If
            End If
            ' The return value and the selection reflect the hit for any button. The Selected
            ' setter redraws the box only when the state flips.
            MouseDown = (nSelect <> enuSelect.enuSelectNone)
            Selected = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' While dragging, erases the old image, moves the anchor per the drag mode and paints the new
    ''' image. It returns True when it acted.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

Dim sNativeErrInfo As String
Dim fNewX As Single
Dim fNewY As Single

        sNativeErrInfo = String.Empty

        Try
            ' Acts only between a hitting MouseDown and its MouseUp.
            If Not mbMouseIn Then
                Exit Function
            End If

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then
                Exit Function
            End If

            MouseMove = True
            ' With the XOR pen active, drawing the current image again erases it before the anchor
            ' moves.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Price-magnet snapping applies only when moving the single point, not when moving the
            ' whole line.
            moPCD.PointDevToUser(fX, fY, fNewX, fNewY, moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1), mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fNewX
                    mfY1 = fNewY
                Case enuSelect.enuSelectAll
                    ' Adds the cursor's travel since the last event. For example, mfX1 = 20, mfX =
                    ' 22 and fNewX = 25 gives mfX1 = 23.
                    mfX1 = mfX1 + (fNewX - mfX)
                    mfY1 = mfY1 + (fNewY - mfY)
            End Select
            mfX = fNewX
            mfY = fNewY

            ' Paints at the new place, still with XOR.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag by replacing the XOR image with a normal one at a whole-bar X, and reports a
    ''' change only if the anchor moved.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            If Not mbMouseIn Then
                Exit Function
            End If

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then
                Exit Function
            End If

            ' Erases while mbMouseIn is still True (XOR). Clearing it next makes the second Draw
            ' paint with the copy pen.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False
            ' Snaps to a whole bar; for example, 23.6 becomes 24. Math.Round rounds halves to
            ' even, so 22.5 becomes 22.
            mfX1 = CSng(Round(mfX1))
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone
            ' Notifies the surface only if the anchor differs from the MouseDown snapshot.
            If (mfX1Orig <> mfX1) Or (mfY1Orig <> mfY1) Then
                moPCD.GraphChange(Me)
            End If
            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Class label followed by the data provider's symbol when one is set.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
Dim sNativeErrInfo As String
Dim strName As String

            sNativeErrInfo = String.Empty

            Try
                strName = "CDrawVline" & ": "
                If Not moDP Is Nothing Then
                    strName = strName & moDP.Symbol
                End If
                Name = strName

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Toggling the value draws the selection box; setting the same value again draws nothing.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
Dim sNativeErrInfo As String

            sNativeErrInfo = String.Empty

            Try
                ' Reports mbSelected, which the setter changes and which controls the box.
                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                      "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
Dim bDraw As Boolean
            bDraw = mbSelected <> Value
            mbSelected = Value
            If bDraw Then
                DrawSelection()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes style, position and timeframe fields. Only a change to ShowAcrossTimeframes notifies
    ''' the surface through GraphChange.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
Dim sNativeErrInfo As String
Dim bRefresh As Boolean

        sNativeErrInfo = String.Empty

        Try
            Select Case nPropId
                Case enuGraphProperties.enuLineStyle
                    moSettings.lLineStyle = CInt(Value)

                Case enuGraphProperties.enuLineWidth
                    moSettings.lLineWidth = CInt(Value)

                Case enuGraphProperties.enuColor
                    moSettings.lColor = CInt(Value)

                ' The date becomes a bar position using the stored period and compression. It is
                ' ignored without a data provider.
                Case enuGraphProperties.enuX1
                    If Not moDP Is Nothing Then
                        mfX1 = ConvertDateToTBO(CDate(Value), _
                                             moDP, _
                                             moSettings.bShowAcrossTimeframes, _
                                             moSettings.nPeriod, _
                                             moSettings.nCompression)
                    End If

                Case enuGraphProperties.enuX2
                    If Not moDP Is Nothing Then
                    End If

                Case enuGraphProperties.enuY1
                    mfY1 = CSng(Value)

                Case enuGraphProperties.enuY2

                Case enuGraphProperties.enuTAG
                    moSettings.lTag = CInt(Value)

                Case enuGraphProperties.enuGraphType
                    moSettings.GraphType = CType(Value, enuGraphType)
                Case enuGraphProperties.enuChartZone
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)
                Case enuGraphProperties.enuPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)
                Case enuGraphProperties.enuCompression
                    moSettings.nCompression = CShort(Value)
                Case enuGraphProperties.enuTPExchange
                    moSettings.sTPExchange = CStr(Value)
                Case enuGraphProperties.enuShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bRefresh = True

                Case enuGraphProperties.enuSymbol

                Case enuGraphProperties.enuSymbolType

            End Select
            If bRefresh And Not moPCD Is Nothing Then
                moPCD.GraphChange(Me)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the blob and restores the placed flag. When placed and a data provider exists, the
    ''' stored date becomes a bar position; when called before Initialize, Initialize does that
    ''' conversion instead.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            moSettings.LoadFromBinary(oValue)
            mbRealLine = CBool(moSettings.nRealLine)

            If mbRealLine And Not moDP Is Nothing Then
                ' Unset dates leave mfX1 and mfY1 unchanged here, while Initialize in the same
                ' case clears the placed flag.
                If (moSettings.dX1 <> #12/30/1899#) And (moSettings.dX2 <> #12/30/1899#) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, _
                                            moDP, _
                                            moSettings.bShowAcrossTimeframes, _
                                            CInt(moSettings.nPeriod), _
                                            moSettings.nCompression)
                    mfY1 = moSettings.fY1
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the tag after CInt, so the value must convert to Integer.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oValue As Object)
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fixed graph type id for vertical lines.
    ''' </summary>
    Public Overrides ReadOnly Property [Type]() As enuGraphType
        Get
Dim sNativeErrInfo As String

            sNativeErrInfo = String.Empty

            Try
                [Type] = enuGraphType.enuGraphTypeVLine

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Hit-test for deletion with the box test turned off, so a click near the anchor counts only
    ''' if it is also on the line. An unplaced line reports a hit anywhere, and the method returns
    ''' False without a surface or data provider.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, _
                                     ByVal fY As Single, _
                                     ByVal fOri_X As Single, _
                                     ByVal fOri_Y As Single, _
                                     ByVal fWidth As Single, _
                                     ByVal fHeight As Single) As Boolean


Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            Delete = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False) <> enuSelect.enuSelectNone

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows frmTrendLineSet modally with a localized title and returns its SettingsChanged flag.
    ''' The form is disposed only after that result is read.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
Dim sNativeErrInfo As String

        sNativeErrInfo = String.Empty

        Try
            Dim frmTemp As New frmTrendLineSet

            frmTemp.Initialize(Me, moPCD)
            frmTemp.Text = TL("Vertical Line Settings")
            frmTemp.ShowDialog()
            DoSettings = frmTemp.SettingsChanged
            frmTemp.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Draws a square in device units around the anchor, 3 pixels to each side; an anchor at (100,
    ''' 50) gives corners (97, 47) and (103, 53). It uses a one-pixel solid pen, switched to XOR
    ''' while dragging, and restores the surface's style, width and draw mode.
    ''' </summary>
    Private Sub DrawSelection()
Dim fX1 As Single
Dim fY1 As Single
Dim nDrawMode As enuPCDDrawMode
Dim nLineStyle As enuLineStyle
Dim nLineWidth As Short

        ' Converted before DrawScale is set to 0 below, with the graph's own scale.
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)

        nDrawMode = moPCD.DrawMode
        nLineStyle = moPCD.LineStyle
        nLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = CType(0, enuLineStyle)
        moPCD.LineWidth = CShort(1)
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0

        ' Draw Box
        moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, _
            0, HighLightColor(moPCD.BackColor))

        ' Restore previous.
        moPCD.LineStyle = nLineStyle
        moPCD.LineWidth = nLineWidth
        moPCD.DrawMode = nDrawMode

    End Sub

    ''' <summary>
    ''' Copies only the style fields and ShowAcrossTimeframes from the default blob; position,
    ''' timeframe and tag are left as they are.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oTempSettings As New CDrawSettingsVLine
        oTempSettings.LoadFromBinary(abySettings)

        With moSettings
            .lColor = oTempSettings.lColor
            .lLineStyle = oTempSettings.lLineStyle
            .lLineWidth = oTempSettings.lLineWidth
            .bShowAcrossTimeframes = oTempSettings.bShowAcrossTimeframes
        End With
    End Sub

    ''' <summary>
    ''' Classifies a device-space click as a hit on the anchor box (Point1), on the line (All) or
    ''' nothing. bBoxes = False skips the box test.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, _
    ByVal y As Single, _
    ByVal fOri_X As Single, _
    ByVal fOri_Y As Single, _
    ByVal fWidth As Single, _
    ByVal fHeight As Single, _
    Optional ByRef bBoxes As Boolean = True) As enuSelect

        Dim fX1 As Single
        Dim fY1 As Single

        DoSelection = enuSelect.enuSelectNone

        ' An unplaced line has nothing to hit, so any click selects point 1 and MouseDown places
        ' the line there.
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPoint1
        Else
            fX1 = moPCD.XUserToDev(mfX1, mlScale)
            fY1 = moPCD.YUserToDev(mfY1, mlScale)

            ' Min and Max let a negative width or height still describe the viewport.
            If (Min(fOri_X, fOri_X + fWidth) <= x) And (x <= Max(fOri_X, fOri_X + fWidth)) And _
                ((Min(fOri_Y, fOri_Y + fHeight) <= y) And (y <= Max(fOri_Y, fOri_Y + fHeight))) Then

                ' Box hit within 3 pixels on both axes. For example, an anchor at (100, 50) with a
                ' click at (102, 48) gives Point1, while a click at (104, 50) falls through to the
                ' line test.
                If (bBoxes And Abs(x - fX1) <= 3 And Abs(y - fY1) <= 3) Then
                    DoSelection = enuSelect.enuSelectPoint1
                Else
                    ' Tests the segment from the anchor to device row 10 at the same X.
                    If PointOnLine(x, y, fX1, fY1, fX1, 10, 4) Then
                        DoSelection = enuSelect.enuSelectAll
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates the settings holder that every other member reads or writes.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsVLine
    End Sub

End Class
