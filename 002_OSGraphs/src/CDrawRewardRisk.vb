' Draws a reward-to-risk figure on a chart picture and lets the user edit it with the mouse. The
' figure is a segment from P2 through P1 on to a ratio point R, with horizontal lines at the P2,
' P1 and R prices and optional labels. The host calls Initialize with a picture and a data
' provider, then calls Draw, the mouse handlers and the settings calls. Terminate drops both
' references, and most methods then exit at their Nothing checks. A drag runs in three steps:
' MouseDown picks a handle through DoSelection and snapshots the coordinates, MouseMove erases and
' redraws under an XOR pen, and MouseUp snaps the values and reports any change. Persistent state
' sits in moSettings, where X positions are saved as dates and converted back with
' ConvertDateToTBO.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSGraphs.modGraphMain
Imports OSUtility.modGraphUtils
Imports OSUtility.modUtility

''' <summary>
''' Exposed to COM under the given class and interface GUIDs, so existing COM clients depend on
''' these values staying fixed.
''' </summary>
<ComClass("29E874FF-E887-42EA-BEA1-16CF39D09C45", "43081F0B-7533-4C17-96FC-6BBB8CCD95B5")> _
Public Class CDrawRewardRisk
    Inherits CGraphBase

#Region "PROPERTIES"

    ''' <summary>
    ''' Property id 1 is handled by GetProperties and SetProperties next to the shared general and
    ''' graph ids, and reads or writes the ratio held in moSettings.
    ''' </summary>
    Public Enum enuRewardRiskProp As Integer
        enuRewardRiskPropRatio = 1
    End Enum

#End Region

#Region "DECLARATIONS"

    ''' <summary>
    ''' Identifies what a mouse press hit: one of the two placed points, the end-width handle, the
    ''' ratio point R, or a line body that moves the whole figure. DoSelection returns it and
    ''' MouseMove switches on it.
    ''' </summary>
    Private Enum enuSelect As Integer
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectPointEnd = 3
        enuSelectRatioPoint = 4
        enuSelectWidth1 = 5
        enuSelectWidth2 = 6
        enuSelectAll = 7
    End Enum

    ''' <summary>
    ''' Picture that supplies coordinate conversion, pen state and drawing. It is set by Initialize
    ''' and cleared by Terminate, and most methods exit early while it or moDP is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture

    ''' <summary>
    ''' False until the figure has been placed. While it is false, DoSelection reports Point2 for
    ''' any press, and MouseDown collapses both points onto the click so the drag stretches out a
    ''' new figure.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True while a drag is in progress. It switches drawing to the XOR pen, so each frame can be
    ''' removed by drawing the same shape again.
    ''' </summary>
    Private mbMouseIn As Boolean

    ''' <summary>
    ''' Handle captured at MouseDown and used by MouseMove until MouseUp resets it to none.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean

    ''' <summary>
    ''' P1 (mfX1, mfY1), P2 (mfX2, mfY2) and the ratio point R (mfXR, mfYR), all in user
    ''' coordinates. R is recomputed by each Draw and read later by DoSelection for hit testing.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    Private mfXR As Single
    Private mfYR As Single

    ''' <summary>
    ''' Snapshot taken on a left-button MouseDown. MouseUp compares against it to decide whether to
    ''' report a change to the picture.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfWidthOrig As Single

    ''' <summary>
    ''' mfX and mfY hold the last mouse position in user units, so MouseMove can shift the whole
    ''' figure by the delta since the previous event. The other four keep the last pane geometry, so
    ''' the mouse handlers can redraw without being passed it.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Persisted settings. The object is created in New, so every member can use it before
    ''' Initialize runs.
    ''' </summary>
    Private moSettings As CDrawSettingsRewardRisk

#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Returns the class name followed by the data provider's symbol when one is attached.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeStack As String = String.Empty
            Dim sTmp As String = String.Empty

            Try

                sTmp = "CDrawRewardRisk: "
                If Not moDP Is Nothing Then sTmp = sTmp & moDP.Symbol

                Name = sTmp

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                ' Only exceptions accepted by FilterNativeException reach this handler, and the
                ' filter fills sNativeStack first. The error is logged and not rethrown, so the
                ' member returns its default value.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Maps a property id to its stored value. X1 and X2 are converted from the picture's X units
    ''' to dates through moDP, or fall back to the current time without one. Y1 and Y2 are returned
    ''' raw, and unknown ids give 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sNativeStack As String = String.Empty

        Try

            Select Case nPropId

                Case enuGeneralProps.enuPropZone
                    GetProperties = moSettings.nChartZone

                Case enuGeneralProps.enuPropPeriod
                    GetProperties = moSettings.nPeriod

                Case enuGeneralProps.enuPropCompression
                    GetProperties = moSettings.nCompression

                Case enuGeneralProps.enuPropExchange
                    GetProperties = moSettings.sTPExchange

                Case enuGeneralProps.enuPropShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes

                Case enuRewardRiskProp.enuRewardRiskPropRatio
                    GetProperties = moSettings.fRatio

                ' The scale-type id and the literal ids 11 and 12 all read the same nScaleType
                ' field.
                Case enuGraphProps.enuGraphPropScaleType, 11, 12
                    GetProperties = moSettings.nScaleType

                Case enuGraphProps.enuGraphPropLineStyle
                    GetProperties = moSettings.lLineStyle

                Case enuGraphProps.enuGraphPropLineWidth
                    GetProperties = moSettings.lLineWidth

                Case enuGraphProps.enuGraphPropColor
                    GetProperties = moSettings.lColor

                Case enuGraphProps.enuGraphPropTag
                    GetProperties = moSettings.lTag

                Case enuGraphProps.enuGraphPropY1
                    GetProperties = mfY1

                Case enuGraphProps.enuGraphPropY2
                    GetProperties = mfY2

                Case enuGraphProps.enuGraphPropX1
                    If Not moDP Is Nothing Then GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression) Else GetProperties = Now

                Case enuGraphProps.enuGraphPropX2
                    If Not moDP Is Nothing Then GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression) Else GetProperties = Now

                Case enuGraphProps.enuGraphPropPriceLabels
                    GetProperties = moSettings.bPriceLabels

                Case enuGraphProps.enuGraphPropExtendLines
                    GetProperties = moSettings.bExtendLines

                Case enuGraphProps.enuGraphPropWidth
                    GetProperties = moSettings.fWidth

                Case Else
                    GetProperties = 0

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Stores a property by id. Values arrive as Object and are converted implicitly to the field
    ''' type, so a value of the wrong kind raises a conversion error that is only logged. X1 and X2
    ''' are ignored while no data provider is attached, because the date cannot be converted without
    ''' it.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)

        Dim bChanged As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            Select Case nPropID

                Case enuGeneralProps.enuPropZone
                    moSettings.nChartZone = Value

                Case enuGeneralProps.enuPropPeriod
                    moSettings.nPeriod = Value

                Case enuGeneralProps.enuPropCompression
                    moSettings.nCompression = Value

                Case enuGeneralProps.enuPropExchange
                    moSettings.sTPExchange = Value

                Case enuGeneralProps.enuPropShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = Value
                    ' The across-timeframes flag is passed to every date/X conversion, so it is
                    ' the only property here that notifies the picture through GraphChange.
                    bChanged = True

                Case enuRewardRiskProp.enuRewardRiskPropRatio
                    moSettings.fRatio = Value

                Case enuGraphProps.enuGraphPropScaleType, 11, 12
                    moSettings.nScaleType = Value

                Case enuGraphProps.enuGraphPropLineStyle
                    moSettings.lLineStyle = Value

                Case enuGraphProps.enuGraphPropLineWidth
                    moSettings.lLineWidth = Value

                Case enuGraphProps.enuGraphPropColor
                    moSettings.lColor = Value

                Case enuGraphProps.enuGraphPropTag
                    moSettings.lTag = Value

                Case enuGraphProps.enuGraphPropY1
                    mfY1 = Value

                Case enuGraphProps.enuGraphPropY2
                    mfY2 = Value

                Case enuGraphProps.enuGraphPropX1
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)

                Case enuGraphProps.enuGraphPropX2
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)

                Case enuGraphProps.enuGraphPropPriceLabels
                    moSettings.bPriceLabels = Value

                Case enuGraphProps.enuGraphPropExtendLines
                    moSettings.bExtendLines = Value

                Case enuGraphProps.enuGraphPropWidth
                    moSettings.fWidth = Value

            End Select

            If bChanged And Not moPCD Is Nothing Then moPCD.GraphChange(Me) 'TTP 2072

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    Public Overrides Function GetTag() As Object

        Dim sNativeStack As String = String.Empty

        Try

            GetTag = moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    Public Overrides Sub SetTag(ByVal Value As Object)

        Dim sNativeStack As String = String.Empty

        Try

            moSettings.lTag = Value

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Selection flag. The setter redraws the handle boxes only when the value actually changes.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get

            Dim sNativeStack As String = String.Empty

            Try

                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

            End Try
        End Get

        Set(ByVal Value As Boolean)

            Dim bChanged As Boolean

            ' Comparing first means that repeated assignments of the same value draw nothing.
            bChanged = (mbSelected <> Value)
            mbSelected = Value
            If bChanged Then DrawSelection()

        End Set
    End Property

    Public Overrides ReadOnly Property [Type]() As enuGraphType
        Get

            Dim sNativeStack As String = String.Empty

            Try

                [Type] = moSettings.GraphType

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Serializes the settings for storage. An empty figure yields Nothing.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()

        Dim sNativeStack As String = String.Empty

        Try

            If IsEmpty = True Then Return Nothing

            'Save Xn values as date only when picture is in same periodicity as selected when setting the graph
            If Not moDP Is Nothing Then

                ' Dates are written only when the picture shows the same periodicity and
                ' compression the figure was made in; otherwise the dates already in moSettings
                ' are kept. Prices are written whenever a data provider is attached.
                If moDP.Periodicity = moSettings.nPeriod And moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2

            End If

            ' The placed flag is stored so that SetSettings and Initialize know whether saved
            ' coordinates exist.
            moSettings.nRealLine = mbRealLine

            GetSettings = moSettings.WriteToBinary

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Loads serialized settings. Coordinates are restored only for a placed figure with a data
    ''' provider present and both dates other than the zero OLE date. Otherwise the current
    ''' coordinates stay as they are, and Initialize may restore them later.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal Value() As Byte)

        Dim sNativeStack As String = String.Empty

        Try

            moSettings.LoadFromBinary(Value)
            mbRealLine = moSettings.nRealLine

            If mbRealLine And Not moDP Is Nothing And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then

                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' True only when a data provider is attached, the figure is not selected, and either X is not
    ''' positive or both points coincide. With no data provider it is False, so GetSettings still
    ''' serializes.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get

            Dim sNativeStack As String = String.Empty

            Try

                'Only real empty when nothing selected
                IsEmpty = (Not moDP Is Nothing) And _
                        (Not mbSelected) And _
                        ((mfX1 <= 0) Or _
                        (mfX2 <= 0) Or _
                        (mfX2 = mfX1 And _
                        mfY1 = mfY2))

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

            End Try
        End Get
    End Property

#End Region

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' Attaches the picture and data provider. A new figure takes default settings from the
    ''' picture, or only the palette line color when there are none, and records the provider's
    ''' periodicity, compression and exchange as its own timeframe. A restored figure converts its
    ''' saved dates back to X positions.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

        Dim sNativeStack As String = String.Empty
        Dim oDefault As Object

        Try

            moDP = oDP
            moPCD = oPicture
            ' Without a data provider nothing else can be set up, although the picture reference
            ' is still kept.
            If moDP Is Nothing Then Exit Sub

            If Not mbRealLine Then

                If moPCD.GetDefaultSettings(enuGraphType.enuGraphTypeRewardRisk, oDefault) Then
                    SetDefaultSettings(oDefault)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

            Else

                ' A zero OLE date marks a coordinate that was never saved. The figure is then
                ' treated as not yet placed, and the next press creates it afresh.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    'Do not set real line if saved value is zero
                    mbRealLine = False
                End If

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Releases both references. Afterwards the drawing and mouse methods exit at their Nothing
    ''' checks.
    ''' </summary>
    Public Overrides Sub Terminate()

        Dim sNativeStack As String = String.Empty

        Try

            moDP = Nothing
            moPCD = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Hit-tests the line bodies only, without the handle boxes, and returns True when the point
    ''' lies on the figure. The enum result converts to True for any value other than none, so a
    ''' figure not yet placed counts as a hit everywhere.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Delete = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Renders the figure for the given pane and stores the pane geometry so the mouse handlers can
    ''' redraw later. Draw mode and scale are changed for the drawing and put back at the end.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim sNativeStack As String = String.Empty
        Dim nDrawMode As enuPCDDrawMode
        Dim nDrawModeNew As enuPCDDrawMode
        Dim fX2 As Single
        Dim fX2Ext As Single
        Dim lClr As Integer
        Dim lClrEff As Integer

        Dim fXRLabel As Single
        Dim fYRLabel As Single
        Dim fXR1Label As Single
        Dim fYR1Label As Single

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Selection boxes are drawn before the flat-line check, so a selected but flat figure
            ' still shows its handles.
            If mbSelected Then DrawSelection()
            ' With equal prices CalcRatioPoint has no slope to follow and would return (0, 0), so
            ' nothing more is drawn.
            If mfY1 = mfY2 Then Exit Sub

            ' The picture's draw mode is saved here and restored at the end, so graphs drawn
            ' afterwards see it unchanged.
            nDrawMode = moPCD.DrawMode

            moPCD.DrawScale = mlScale

            ' During a drag the XOR pen lets MouseMove erase the previous frame by drawing it
            ' again before the points change.
            nDrawModeNew = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
            moPCD.ForeColor = moSettings.lColor
            moPCD.DrawMode = nDrawModeNew
            moPCD.LineStyle = moSettings.lLineStyle
            moPCD.LineWidth = moSettings.lLineWidth

            ' User X of the pane's right edge. It ends the horizontals when lines are extended and
            ' caps them otherwise.
            fX2 = moPCD.XDevToUser(fOri_X + fWidth, mlScale)

            'Assign colors for reward risk lines
            lClr = RGB(0, 255, 0) 'Green
            ' P2's horizontal is drawn red and R's horizontal green, while P1's uses the
            ' configured color.
            lClrEff = RGB(255, 0, 0) 'Red

            ' R lies beyond P1 on the line from P2, at fRatio times the P2-to-P1 distance. The
            ' horizontals then end at the pane edge when extending; otherwise they end at the
            ' rightmost of R, P1 and P2 plus the width setting, capped at the edge. With R at 120,
            ' P1 at 100, P2 at 90, width 10 and edge 125, the end is min(130, 125) = 125.
            CalcRatioPoint(mfX2, mfY2, mfX1, mfY1, moSettings.fRatio, False, mfXR, mfYR)

            'All vertical lines are drawn at fX2 
            fX2Ext = IIf(moSettings.bExtendLines, fX2, Math.Min(Math.Max(mfXR, Math.Max(mfX1, mfX2)) + moSettings.fWidth, fX2))

            'Draw Trend line
            Call MyBase.DrawTrendLine(enuGraphType.enuGraphTypeSegment, moPCD, fOri_X, fOri_Y, fWidth, fHeight, mfX2, mfY2, mfXR, mfYR, 0, moSettings.lColor)

            'Eff horizontal P2
            moPCD.Line(enuGraphType.enuGraphTypeOther, mfX2, mfY2, fX2Ext, mfY2, 0, lClrEff)
            If moSettings.bPriceLabels Then
                ' Scale type 12 labels P2 with its percentage distance from P1 instead of its
                ' price. For example, P1 50 and P2 45 give 10.00%. The guard skips the label when
                ' P1 is zero.
                If moSettings.nScaleType = 12 Then
                    If mfY1 <> 0 Then DrawLabel(FormatPrice(Math.Abs(mfY2 - mfY1) / mfY1 * 100) & "%", mfX2, mfY2)
                Else
                    DrawLabel(FormatPrice(mfY2), mfX2, mfY2)
                End If
            End If

            'P1 horizontal
            moPCD.Line(enuGraphType.enuGraphTypeOther, mfX1, mfY1, fX2Ext, mfY1, 0, moSettings.lColor)
            ' P1 is labelled with its plain price whatever the scale type.
            If moSettings.bPriceLabels Then
                DrawLabel(FormatPrice(mfY1), mfX1, mfY1)
            End If

            'R horizontal
            moPCD.Line(enuGraphType.enuGraphTypeOther, mfXR, mfYR, fX2Ext, mfYR, 0, lClr)
            If moSettings.bPriceLabels Then
                ' In the percentage form, R's label is its distance from P1 divided by P1's price.
                If moSettings.nScaleType = 12 Then
                    DrawLabel(FormatPrice(Math.Abs(mfY1 - mfYR) / mfY1 * 100) & "%", mfXR, mfYR)
                Else
                    DrawLabel(FormatPrice(mfYR), mfXR, mfYR)
                End If
            End If

            'Reward risk labels
            CalcRatioPoint(mfX2, mfY2, mfX1, mfY1, -0.5, False, fXR1Label, fYR1Label)
            ' A ratio of -0.5 places this label at the midpoint between P2 and P1, marking the
            ' unit leg of the figure.
            DrawLabel("1", fXR1Label, fYR1Label)

            ' Half the ratio puts the ratio label halfway between P1 and R.
            CalcRatioPoint(mfX2, mfY2, mfX1, mfY1, moSettings.fRatio / 2, False, fXRLabel, fYRLabel)
            DrawLabel(Format(moSettings.fRatio), fXRLabel, fYRLabel)


            ' The scale is reset to 0 rather than to a saved value, while the draw mode comes back
            ' from the copy taken earlier.
            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Starts a selection or a drag. A drag left open by an earlier press is finished first through
    ''' MouseUp. The return value and the Selected state both say whether a handle or a line was
    ''' hit.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeStack As String = String.Empty
        Dim nSelect As enuSelect

        Try

            ' Geometry is stored even if the method then exits, so later redraws use the latest
            ' pane size.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            If mbMouseIn Then
                Call MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' For a figure not yet placed this is always Point2, so the first press both creates
            ' and selects it.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            ' Only the left button starts a drag. Other buttons only update the selection.
            If (nButton And enuMouseButtons.enuLeftButton) Then

                ' Originals are captured before any change, so MouseUp can tell whether the drag
                ' altered anything.
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mfWidthOrig = moSettings.fWidth

                mnSelect = nSelect
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)

                ' The press position in user units is the origin for the first move delta in a
                ' whole-figure drag.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                ' First placement puts both points at the click. The Point2 drag then pulls P2
                ' away from P1.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If

            End If

            MouseDown = nSelect <> enuSelect.enuSelectNone
            ' Setting Selected draws or clears the handle boxes when the state changes.
            Selected = nSelect <> enuSelect.enuSelectNone

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Updates the dragged handle and redraws. It returns True while a drag is active and False
    ''' when nothing is being dragged.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim fXNew As Single
        Dim fYNew As Single
        Dim bMagnet As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            If Not mbMouseIn Then Exit Function
            MouseMove = True

            ' Drawn once with the old coordinates under the XOR pen, which erases the previous
            ' frame before the values change.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' Price-magnet snapping applies only to the two placed points, never to the ratio,
            ' width or whole-figure drags.
            bMagnet = (moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2))

            moPCD.PointDevToUser(fX, fY, fXNew, fYNew, bMagnet, mlScale)
            moPCD.DrawScale = 0

            Select Case mnSelect

                Case enuSelect.enuSelectPoint1
                    mfX1 = fXNew
                    mfY1 = fYNew

                Case enuSelect.enuSelectPoint2
                    mfX2 = fXNew
                    mfY2 = fYNew

                ' The end-width handle sets the width as the distance from R when R's price is
                ' above P2's, otherwise from P2. A new width is accepted only when it is greater
                ' than 1.
                Case enuSelect.enuSelectPointEnd

                    If mfYR > mfY2 Then
                        If fXNew > mfXR + 1 Then moSettings.fWidth = fXNew - mfXR
                    Else
                        If fXNew > mfX2 + 1 Then moSettings.fWidth = fXNew - mfX2
                    End If

                Case enuSelect.enuSelectRatioPoint
                    ' Dragging R rewrites the ratio from the mouse price. With P2 at 100, P1 at
                    ' 110 and the mouse at 140, (140 - 100) / (110 - 100) - 1 = 3. No update
                    ' happens when P1 and P2 share a price, or when the mouse lies between 1%
                    ' below the lower and 1% above the higher of the two prices.
                    If mfY2 - mfY1 <> 0 Then
                        If fYNew < Math.Min(mfY1, mfY2) * 0.99 Or fYNew > Math.Max(mfY1, mfY2) * 1.01 Then
                            moSettings.fRatio = Math.Abs(((fYNew - mfY2) / (mfY1 - mfY2)) - 1)
                            ' The raw ratio is snapped using its 1- and 2-decimal roundings. 2.31
                            ' gives 2.3 and 2.31, which are closer than 0.025, so the result is
                            ' 2.3. 2.37 gives 2.4 and 2.37, so the result is 2.4 - 0.05 = 2.35.
                            ' 2.33 gives 2.3 and 2.33, so the result is 2.3 + 0.05 = 2.35.
                            Dim fAROUNDOFFLOWER As Single = CSng(Math.Round(moSettings.fRatio, 1))
                            Dim fAROUNDOFFHIGHER As Single = CSng(Math.Round(moSettings.fRatio, 2))
                            If (Math.Abs(fAROUNDOFFLOWER - fAROUNDOFFHIGHER) < 0.025) Then
                                moSettings.fRatio = fAROUNDOFFLOWER
                            Else
                                If (fAROUNDOFFLOWER < fAROUNDOFFHIGHER) Then
                                    moSettings.fRatio = fAROUNDOFFLOWER + 0.05
                                Else
                                    moSettings.fRatio = fAROUNDOFFLOWER - 0.05
                                End If
                            End If
                        End If
                    End If

                ' Both points move by the mouse delta since the previous event, and R follows on
                ' the next Draw.
                Case enuSelect.enuSelectAll
                    mfX1 = mfX1 + fXNew - mfX
                    mfY1 = mfY1 + fYNew - mfY
                    mfX2 = mfX2 + fXNew - mfX
                    mfY2 = mfY2 + fYNew - mfY

            End Select

            ' Saved as the origin for the next delta.
            mfX = fXNew
            mfY = fYNew

            ' The second draw paints the updated figure, still under XOR while the drag lasts.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. It erases the XOR frame, snaps the X values and the width to whole units, and
    ''' repaints with the normal pen. A change is reported when any coordinate or the width differs
    ''' from the MouseDown snapshot.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            If Not mbMouseIn Then Exit Function

            ' This draw still uses XOR because mbMouseIn is cleared only afterwards, so it removes
            ' the last drag frame.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mbMouseIn = False

            'Aligning X Ratio Points to nearest timeunit
            mfX1 = Math.Round(mfX1) 'Point 1
            ' Math.Round rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
            mfX2 = Math.Round(mfX2) 'Point 2

            'Aligning Width to nearest timeunit
            moSettings.fWidth = Math.Round(moSettings.fWidth)

            ' With mbMouseIn now False this draws with the copy pen, leaving the final image on
            ' the picture.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mnSelect = enuSelect.enuSelectNone

            ' The comparison runs after rounding, so a drag that rounds back to its starting
            ' values reports no change.
            If mfX1Orig <> mfX1 Or _
                mfX2Orig <> mfX2 Or _
                mfY1Orig <> mfY1 Or _
                mfY2Orig <> mfY2 Or _
                mfWidthOrig <> moSettings.fWidth Then
                moPCD.GraphChange(Me)
            End If

            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Shows the trend-line settings dialog modally with a reward-risk title and returns whether
    ''' the dialog reported changed settings. The dialog is disposed afterwards.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            Dim oSettingsUI As New frmTrendLineSet
            oSettingsUI.Initialize(Me, moPCD)
            oSettingsUI.Text = TL("Reward Risk Settings")
            oSettingsUI.ShowDialog()

            DoSettings = oSettingsUI.SettingsChanged
            oSettingsUI.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Decides, from the saved dates and prices rather than the live X values, whether the figure
    ''' counts as outdated for a pane with the given date range and user rectangle. When the figure
    ''' is kept but neither end lies in the rectangle, the saved dates and prices are rewritten to
    ''' move it.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean

        Dim oP1 As TypePoint, oP2 As TypePoint, oP1Tmp As TypePoint, oP2Tmp As TypePoint
        Dim bP1In As Boolean, bP2In As Boolean
        Dim oMin As TypePoint, oMax As TypePoint
        Dim dXYTmp As Date
        Dim sNativeStack As String = String.Empty

        Try

            'Make sure min/max are the right way around
            If dMinX > dMaxX Then dXYTmp = dMinX : dMinX = dMaxX : dMaxX = dXYTmp

            ' Normalizes the rectangle, so the corner order used by the caller does not matter.
            oMin.dX = Math.Min(fXLeft, fXRight)
            oMin.dY = Math.Min(fYTop, fYBottom)
            oMax.dX = Math.Max(fXLeft, fXRight)
            oMax.dY = Math.Max(fYTop, fYBottom)

            With moSettings

                'Check the line lies in the time range
                If .dX1 < dMinX Or .dX1 > dMaxX Or _
                   .dX2 < dMinX Or .dX2 > dMaxX Then IsOutdated = True : Exit Function

                'Get as points
                'Reject if no compression ie. invalid
                If Not .nCompression > 0 Then IsOutdated = True : Exit Function

                'Check if TRENDLINE is inside resolution then do not redraw
                If .bShowAcrossTimeframes Then
                    ' Across timeframes, dates map through the pane's own periodicity and
                    ' compression; otherwise they map through the timeframe the figure was made
                    ' in.
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression) : oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression) : oP2.dY = .fY2
                Else
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression) : oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression) : oP2.dY = .fY2
                End If
                bP1In = PointInRect(oP1, oMin, oMax, True) : bP2In = PointInRect(oP2, oMin, oMax, True)

                'Don't redraw if any part of the trendline is within the viewport
                If bP1In Or bP2In Then IsOutdated = False : Exit Function

                'No part of the TrendLine inside the Pane. And Paneresolution is equal to the trendline 
                'period/compression then do not redraw the trendline
                'EXCEPT if the panning caused the trend line to go off the scale completely
                If (.fY1 < oMin.dY Or .fY1 > oMax.dY) And _
                   (.fY2 < oMin.dY Or .fY2 > oMax.dY) Then
                    ' When both prices are outside the vertical range, a figure from a different
                    ' timeframe is kept (False), while one from the pane's own timeframe is
                    ' reported outdated (True).
                    If moSettings.nPeriod <> oDP.Periodicity OrElse Not moSettings.nCompression = oDP.Compression Then
                        IsOutdated = False
                        Exit Function
                    Else
                        'Where the compression and period of the trendline 
                        ' is same as that of the selected chart pane Period/Compression then do not include 
                        'the graph in mass print.
                        IsOutdated = True
                        Exit Function
                    End If
                End If
            End With

            'If the trendline is redrawn during resize of pane, set the new values into the setting buffer

            With oP1Tmp : .dX = fXLeft : .dY = oP1.dY : End With
            ' Reached when neither end is inside the rectangle but a price is in range. P1 moves
            ' to the rectangle's left X with its price kept, and P2 keeps its X offset from P1;
            ' for example, P1 at 40, P2 at 55 and a left edge of 100 give 100 and 115.
            With oP2Tmp : .dX = fXLeft + (oP2.dX - oP1.dX) : .dY = oP2.dY : End With

            ' The shifted X values are rounded to whole units by CInt, then converted back to
            ' dates through the same timeframe used above.
            With moSettings
                If .bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(oP1Tmp.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oP2Tmp.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(oP1Tmp.dX), .nPeriod, .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oP2Tmp.dX), .nPeriod, .nCompression)
                End If
                .fY1 = oP1Tmp.dY
                .fY2 = oP2Tmp.dY

            End With

            'A graph is redrawn...Let the Parent form of the Graph do the Repainting
            IsOutdated = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

#End Region

#Region "PRIVATE METHODS"

    ''' <summary>
    ''' Copies the appearance, ratio, scale-type and across-timeframes fields from a
    ''' default-settings blob into moSettings. Timeframe, coordinates and tag are left untouched.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oTemp As New CDrawSettingsRewardRisk

        oTemp.LoadFromBinary(abySettings)

        With moSettings
            .bExtendLines = oTemp.bExtendLines
            .bPriceLabels = oTemp.bPriceLabels
            .fWidth = oTemp.fWidth
            .lColor = oTemp.lColor
            .lLineStyle = oTemp.lLineStyle
            .lLineWidth = oTemp.lLineWidth
            .fRatio = oTemp.fRatio
            .nScaleType = oTemp.nScaleType
            .bShowAcrossTimeframes = oTemp.bShowAcrossTimeframes
        End With

    End Sub

    ''' <summary>
    ''' Draws 7-pixel handle boxes in device coordinates at R, P1 and P2, plus one at the end-width
    ''' position on P1's price when lines are not extended. The boxes use a highlight color derived
    ''' from the background. Pen style, width and mode are saved and restored; fore color and scale
    ''' are left as set here.
    ''' </summary>
    Private Sub DrawSelection()

        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fXR As Single
        Dim fYR As Single
        Dim fXWidth As Single

        Dim nDrawMode As enuPCDDrawMode
        Dim nLStyle As Short
        Dim nLWidth As Short

        Dim lClr As Integer

        'Get coords
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)

        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        'Save pen props
        nDrawMode = moPCD.DrawMode
        nLStyle = moPCD.LineStyle
        nLWidth = moPCD.LineWidth

        'Draw
        moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
        moPCD.LineStyle = 0
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0

        ' Called with bDevScale True, so R comes back in device units like the other handles.
        CalcRatioPoint(mfX2, mfY2, mfX1, mfY1, moSettings.fRatio, True, fXR, fYR)

        If Not moSettings.bExtendLines Then
            ' The width handle's X mirrors Draw's end position without the pane-edge cap. R is
            ' converted to user units to take the maximum, and the result is converted back to
            ' device units.
            fXWidth = moPCD.XUserToDev(Math.Max(moPCD.XDevToUser(fXR, mlScale), Math.Max(mfX1, mfX2)) + moSettings.fWidth, mlScale)
        End If

        'Create a box at each end of the rewards line
        'For the ratio line there is no vertex - just a hotspot in the middle,
        'controlled by x1 & x2 - which will move both ends, and can only move coords
        lClr = HighLightColor(moPCD.BackColor)
        Call moPCD.Line(enuLineFlags.B, fXR - 3, fYR - 3, fXR + 3, fYR + 3, 0, lClr)
        Call moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, lClr)
        Call moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, lClr)

        'The end width line is only visible when the extend lines setting is off
        If Not moSettings.bExtendLines Then Call moPCD.Line(enuLineFlags.B, fXWidth - 3, fY1 - 3, fXWidth + 3, fY1 + 3, 0, lClr)

        moPCD.LineStyle = nLStyle
        moPCD.LineWidth = nLWidth
        moPCD.DrawMode = nDrawMode

    End Sub

    ''' <summary>
    ''' Hit-tests a device point against the figure and returns the handle hit, or none. The order
    ''' is R, P1, the end-width handle, P2, and finally the line bodies. Handle boxes reach 3 pixels
    ''' each way and are skipped when bBoxes is False. Falling through to Skip leaves the result at
    ''' its default, none.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect

        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fXR As Single
        Dim fYR As Single
        Dim fXWidth As Single
        Dim fX2Ext As Single

        Dim bVert As Boolean

        'Treat mouse button as select if not yet a line
        If Not mbRealLine Then

            DoSelection = enuSelect.enuSelectPoint2

        Else
            ' User X of the pane's right edge, used as the end of the horizontals when lines are
            ' extended.
            fX2Ext = moPCD.XDevToUser(fOri_X + fWidth, mlScale)
            fXR = moPCD.XUserToDev(mfXR, mlScale)
            fYR = moPCD.YUserToDev(mfYR, mlScale)

            If bBoxes And Math.Abs(x - fXR) <= 3 And Math.Abs(y - fYR) <= 3 Then

                'Must test this first - the ratio line is within the ratio box
                DoSelection = enuSelect.enuSelectRatioPoint

            Else
                fX1 = moPCD.XUserToDev(mfX1, mlScale)
                fY1 = moPCD.YUserToDev(mfY1, mlScale)

                If bBoxes And Math.Abs(x - fX1) <= 3 And Math.Abs(y - fY1) <= 3 Then

                    DoSelection = enuSelect.enuSelectPoint1

                Else

                    ' The end-width X matches where Draw ends the horizontals, but without the cap
                    ' at the pane edge.
                    If moSettings.bExtendLines Then
                        fXWidth = moPCD.XUserToDev(fX2Ext, mlScale)
                    Else
                        fXWidth = moPCD.XUserToDev(Math.Max(mfXR, Math.Max(mfX1, mfX2)) + moSettings.fWidth, mlScale)
                    End If

                    ' The end-width handle is tested on P1's price row, where DrawSelection places
                    ' its box.
                    If bBoxes And Math.Abs(x - fXWidth) <= 3 And Math.Abs(y - fY1) <= 3 Then

                        DoSelection = enuSelect.enuSelectPointEnd

                    Else
                        fX2 = moPCD.XUserToDev(mfX2, mlScale)
                        fY2 = moPCD.YUserToDev(mfY2, mlScale)

                        If bBoxes And Math.Abs(x - fX2) <= 3 And Math.Abs(y - fY2) <= 3 Then

                            DoSelection = enuSelect.enuSelectPoint2

                        Else

                            'Trendline - point on line tests
                            'Rejected if the two end prices are the same
                            If Math.Abs(mfY2 - mfY1) = 0 Then GoTo Skip

                            'Select vertical of Entry - P1 - or P2 - choose the one closest to R
                            If mfYR > mfY1 Then
                                ' bVert chooses which placed point the diagonal from R is tested
                                ' against. When R is above P1, P1 is used only if P2 is also above
                                ' P1; otherwise P1 is used only if P2 is below it. In all other
                                ' cases the test runs from R to P2.
                                bVert = TIIf(mfY1 < mfY2, True, False)
                            Else
                                bVert = TIIf(mfY1 > mfY2, True, False)
                            End If

                            'Select trendline between P1 & ratio points, P2 & Ratio points
                            If PointOnSegment(x, y, fX1, fY1, fXWidth, fY1, 4) _
                                        OrElse PointOnSegment(x, y, fX2, fY2, fXWidth, fY2, 4) _
                                        OrElse PointOnSegment(x, y, fXR, fYR, fXWidth, fYR, 4) Then
                                ' A point within 4 pixels of any horizontal selects the whole
                                ' figure for moving.
                                DoSelection = enuSelect.enuSelectAll
                                'Select open lines Between P1, P2 and R
                            ElseIf PointOnSegment(x, y, fXR, fYR, TIIf(bVert, fX1, fX2), TIIf(bVert, fY1, fY2), 4) Then
                                DoSelection = enuSelect.enuSelectAll
                            Else
                                GoTo Skip
                            End If

                        End If

                    End If

                End If

            End If

        End If


Skip:
    End Function

    ''' <summary>
    ''' Finds the point on the line from point 1 through point 2, continued past point 2 by fRatio
    ''' times their distance, working in device coordinates. Callers pass P2 as point 1 and P1 as
    ''' point 2. With device Y values of 100 and 200 and ratio 2, the result Y is 200 + 100 × 2 =
    ''' 400, and X lies 2 × (X1 − X2) beyond P1. A ratio of -0.5 gives the midpoint. Results are
    ''' converted back to user units unless bDevScale is set.
    ''' </summary>
    Private Sub CalcRatioPoint(ByVal fXPoint1 As Single, ByVal fYPoint1 As Single, ByVal fXPoint2 As Single, ByVal fYPoint2 As Single, ByVal fRatio As Single, ByVal bDevScale As Boolean, ByRef fX As Single, ByRef fY As Single)

        Dim fXDev1 As Single, fXDev2 As Single, fYDev1 As Single, fYDev2 As Single
        Dim fDX As Double, fDY As Double


        ' Converted without magnet snapping, so R follows the on-screen slope of the line.
        Call moPCD.PointUserToDev(fXPoint1, fYPoint1, fXDev1, fYDev1, False, mlScale)
        Call moPCD.PointUserToDev(fXPoint2, fYPoint2, fXDev2, fYDev2, False, mlScale)

        fDX = fXDev2 - fXDev1
        fDY = fYDev2 - fYDev1

        ' Points at the same device height give no slope, so (0, 0) is returned.
        If fDY = 0 Then
            fX = 0
            fY = 0
        Else
            'y Intercept of dev. incline
            If fXDev1 < fXDev2 Then
                'Line increasing left to right
                fY = fYDev2 + ((fYDev2 - fYDev1) * fRatio)
                'Slope of incline to ratio point in user coordinates
                fX = fXDev2 + fDX * (fY - fYDev2) / fDY
            Else
                'Line increasing right to left
                fY = fYDev2 + ((fYDev2 - fYDev1) * fRatio)
                'Slope of incline to ratio point in user coordinates
                fX = fXDev2 + fDX * (fY - fYDev2) / fDY
            End If
            If Not bDevScale Then
                fX = moPCD.XDevToUser(fX, mlScale)
                fY = moPCD.YDevToUser(fY, mlScale)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws right-aligned text just left of the given user point, offset 2 pixels vertically. The
    ''' vertical direction flips depending on whether P1 lies left of P2.
    ''' </summary>
    Private Sub DrawLabel(ByVal sLabel As String, ByVal fX As Single, ByVal fY As Single)

        Dim fXIncr As Single, fYIncr As Single, nPrevScale As Integer

        ' The 2-pixel offsets are measured in user units at the current scale.
        fXIncr = Math.Abs(moPCD.XDevToUser(2, mlScale) - moPCD.XDevToUser(0, mlScale))
        fYIncr = Math.Abs(moPCD.YDevToUser(2, mlScale) - moPCD.YDevToUser(0, mlScale))
        fYIncr = Math.Abs(fYIncr) * CSng(IIf(mfX1 < mfX2, -1, 1))

        'Reset the drawing scale to user because the X and Y Position values are sent from the user scale
        nPrevScale = moPCD.DrawScale
        ' The position is converted with mlScale while the picture scale is 0, and the caller's
        ' scale is restored afterwards.
        moPCD.DrawScale = 0
        'Draw the text
        moPCD.Text(sLabel, moPCD.XUserToDev(fX - fXIncr, mlScale), moPCD.YUserToDev(fY + fYIncr, mlScale), 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatRight)
        'Reset the drawing scale to the previous value
        moPCD.DrawScale = nPrevScale

    End Sub

    ''' <summary>
    ''' Chooses the number of decimals from the lower of the two placed prices, not from the value
    ''' being formatted. Below 3 gives four places, below 10 gives three, and anything else gives
    ''' two; for example, with prices 2.5 and 4, the value 1.25 prints as 1.2500.
    ''' </summary>
    Private Function FormatPrice(ByVal fPrice As Single) As String

        Dim fMinY As Single

        fMinY = Math.Min(mfY1, mfY2)

        If fMinY < 3 Then
            FormatPrice = Format(fPrice, "0.0000")
        ElseIf fMinY < 10 Then
            FormatPrice = Format(fPrice, "0.000")
        Else
            FormatPrice = Format(fPrice, "0.00")
        End If

    End Function

#End Region

    ''' <summary>
    ''' Settings must exist before Initialize, SetSettings or any property call, all of which read
    ''' or write them.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsRewardRisk
    End Sub

End Class
