' Implements a chart trend-line object whose graph type (segment, support, ray or full line) comes
' from its settings. It holds two endpoints as time-base offsets (X) and values (Y) on an
' IOTPicture surface. Initialize binds it to a data provider and picture, then either prepares a
' new line from defaults or converts saved dates back to offsets. MouseDown places or hit-tests
' the line, MouseMove redraws it with an XOR pen while an endpoint or the whole line is dragged,
' and MouseUp snaps X to whole offsets and reports changes through GraphChange. GetSettings and
' SetSettings carry the state through a CDrawSettingsTrendline binary blob, converting offsets to
' dates, and IsOutdated decides from a date range and a rectangle whether the line is kept.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility.modGraphUtils

''' <summary>
''' Exposed to COM with fixed class and interface identifiers, so COM callers reach these overrides
''' through stable IDs.
''' </summary>
<ComClass("D5BE193B-C92B-408B-99F6-6851145A854F", "9CC4D55C-6702-443B-B780-A381AA4B1E54")> _
Public Class CDrawTrendline
    Inherits CGraphBase

    ''' <summary>
    ''' Drawing surface passed to Initialize. Every draw, coordinate conversion and GraphChange
    ''' notification goes through it, and most methods exit early while it or moDP is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture

    'Alert incone index
    Private mlAlertTexture As Integer

    ''' <summary>
    ''' False until the line has actual endpoints. MouseDown sets it on the first left click,
    ''' SetSettings restores it from the saved nRealLine flag, and Initialize clears it again when a
    ''' saved date is unset. While False, DoSelection reports enuSelectPoint2 for any point.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True only while a left-button drag that hit the line is in progress. It switches Draw and
    ''' DrawSelection to the XOR pen, so drawing the same shape twice erases it, and it gates
    ''' MouseMove and MouseUp.
    ''' </summary>
    Private mbMouseIn As Boolean

    Private Enum enuSelect 'Selection while MovingMouse Dowm
        enuSelectNone 'If in tool area but not on line
        enuSelectPoint1 'If in tool area and on point 1
        enuSelectPoint2 'If in tool area and on point 2
        enuSelectAll 'If in tool area and on line
    End Enum

    Private mnSelect As enuSelect 'Selection when mouse is down
    ''' <summary>
    ''' Set through the Selected property or by MouseDown; while True, Draw paints the endpoint
    ''' marks and IsEmpty always returns False.
    ''' </summary>
    Private mbSelected As Boolean

    Private mfX1 As Single 'Timebase point 1
    Private mfX2 As Single 'Timebase point 2
    Private mfY1 As Single 'Value point 1
    Private mfY2 As Single 'Value point 2

    ''' <summary>
    ''' Endpoint copies taken on each left MouseDown; MouseUp compares the final endpoints with them
    ''' to decide whether GraphChange must fire.
    ''' </summary>
    Private mfX1Orig As Single 'Position point 1
    Private mfX2Orig As Single 'Position point 2
    Private mfY1Orig As Single 'Position point 1
    Private mfY2Orig As Single 'Position point 2

    ''' <summary>
    ''' Last mouse position in user units during a drag; MouseMove adds the difference from it to
    ''' both endpoints when the whole line is moved.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single

    ''' <summary>
    ''' Plot area remembered from the last Draw or MouseDown. MouseMove and MouseUp redraw with this
    ''' geometry of the previous paint, which keeps the XOR erase aligned with what was drawn.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    'Settings
    Private moSettings As CDrawSettingsTrendline

#Region "Property Branch"

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Identifies the object as the class label followed by the provider's symbol, or the
            ' bare label before a provider is set.
            Dim sNATIVEEXCEPTIONINFO As String = String.Empty
            Try

                Dim sName As String = "CDrawTrendLine: "
                If moDP IsNot Nothing Then sName &= moDP.Symbol
                Return sName

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

                ' Only exceptions accepted by the FilterNativeException filter land here. After
                ' logging, the getter falls through and returns Nothing, while any other exception
                ' propagates to the caller.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

            End Try
        End Get

    End Property

#End Region

#Region "Get Property"

    ''' <summary>
    ''' Maps a property id to the matching setting or endpoint field. X endpoints are converted from
    ''' offsets to dates through the provider in the stored timeframe, and Y values are returned
    ''' unchanged.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            Select Case nPropId
                Case enuGraphPropId.lLineStyle
                    GetProperties = moSettings.lLineStyle
                Case enuGraphPropId.lLineWidth
                    GetProperties = moSettings.lLineWidth
                Case enuGraphPropId.lColor
                    GetProperties = moSettings.lColor
                Case enuGraphPropId.dX1
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        ' Without a provider no offset can be converted, so the current time is
                        ' returned.
                        GetProperties = Now
                    End If
                Case enuGraphPropId.dX2
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case enuGraphPropId.fY1
                    GetProperties = mfY1
                Case enuGraphPropId.fY2
                    GetProperties = mfY2
                Case enuGraphPropId.lTag
                    GetProperties = moSettings.lTag
                Case enuGraphPropId.bAlert
                    GetProperties = moSettings.bAlert
                Case enuGraphPropId.bEnabled
                    GetProperties = moSettings.bEnabled
                Case enuGraphPropId.nGraphType
                    GetProperties = moSettings.GraphType
                Case enuGraphPropId.nChartZone
                    GetProperties = moSettings.nChartZone
                Case enuGraphPropId.nPeriod
                    GetProperties = moSettings.nPeriod
                Case enuGraphPropId.nCompression
                    GetProperties = moSettings.nCompression
                Case enuGraphPropId.sExchange
                    GetProperties = moSettings.sTPExchange
                Case enuGraphPropId.bShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                Case Else
                    ' Unknown ids return 0 rather than raising.
                    GetProperties = 0
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

#End Region 'Get Property

#Region "Set Property"

    ''' <summary>
    ''' Writes one property by id. Only the alert and across-timeframes flags set bReDraw, so only
    ''' those two notify the picture through GraphChange; other changes are stored without
    ''' notification.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            Dim bReDraw As Boolean

            Select Case nPropID
                Case enuGraphPropId.lLineStyle
                    moSettings.lLineStyle = Value
                Case enuGraphPropId.lLineWidth
                    moSettings.lLineWidth = Value
                Case enuGraphPropId.lColor
                    moSettings.lColor = Value
                Case enuGraphPropId.dX1
                    If moDP IsNot Nothing Then
                        ' Dates become offsets only while a provider exists; otherwise the value
                        ' is dropped and the old offset kept.
                        mfX1 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case enuGraphPropId.dX2
                    If moDP IsNot Nothing Then
                        mfX2 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case enuGraphPropId.fY1
                    mfY1 = Value
                Case enuGraphPropId.fY2
                    mfY2 = Value
                Case enuGraphPropId.lTag
                    moSettings.lTag = Value
                Case enuGraphPropId.bAlert
                    moSettings.bAlert = CBool(Value)
                    bReDraw = True
                Case enuGraphPropId.bShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bReDraw = True
                Case enuGraphPropId.bEnabled
                    moSettings.bEnabled = CBool(Value)
                Case enuGraphPropId.nGraphType
                    moSettings.GraphType = Value
                Case enuGraphPropId.nChartZone
                    moSettings.nChartZone = Value
                Case enuGraphPropId.nPeriod
                    moSettings.nPeriod = Value
                Case enuGraphPropId.nCompression
                    moSettings.nCompression = Value
                Case enuGraphPropId.sExchange
                    moSettings.sTPExchange = Value
                ' Provider index and symbol ids are accepted but change nothing here.
                Case enuGraphPropId.lDPIndex, enuGraphPropId.sSymbol
            End Select

            If bReDraw And moPCD IsNot Nothing Then moPCD.GraphChange(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Sub

#End Region 'Set Properties

#Region "Tag Property"

    ''' <summary>
    ''' The tag is kept in moSettings, so it is the same value the lTag property id reads and
    ''' writes.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try

            Return moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try

            moSettings.lTag = Value

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Sub

#End Region 'Tag Property

#Region "Type Property"

    ''' <summary>
    ''' The graph type is a setting, not fixed by the class, so one class serves segments, support
    ''' lines, rays and full lines. Changing nGraphType through SetProperties changes how the line
    ''' draws and hit-tests.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sNATIVEEXCEPTIONINFO As String = String.Empty

            Try

                Type = moSettings.GraphType

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

            End Try

        End Get
    End Property

#End Region 'Type Property

#Region "Selection Property"


    Public Overrides Property Selected() As Boolean
        Get
            Dim sNATIVEEXCEPTIONINFO As String = String.Empty

            Try

                ' The getter reports mbSelected, which the setter stores and which also drives
                ' the selection marks and IsEmpty.
                Return mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

            End Try

        End Get

        Set(ByVal Value As Boolean)
            ' Marks are drawn only on a False-to-True change; deselecting draws nothing here.
            Dim bChanged As Boolean = mbSelected <> Value
            mbSelected = Value

            If bChanged AndAlso mbSelected Then DrawSelection()
        End Set
    End Property


#End Region 'Selection Property

#Region "Settings Property"

    ''' <summary>
    ''' Serializes the line for storage. An empty line returns Nothing, so callers get no blob for a
    ''' degenerate or unplaced line.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty


        Try

            If IsEmpty Then Return Nothing

            'Update TimeBase position
            If moDP IsNot Nothing Then
                ' Dates are refreshed only when the provider shows the same periodicity and
                ' compression the line was drawn in, because offsets from another timeframe would
                ' map to different dates; otherwise the saved dates are kept. Y values are copied
                ' whenever a provider exists.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If

                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If

            'Is this a realline?
            moSettings.nRealLine = CByte(mbRealLine)

            Return moSettings.WriteToBinary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Loads the blob into moSettings. The flag round-trips because CByte(True) is nonzero and
    ''' CBool maps any nonzero byte back to True. Endpoint fields are rebuilt only for a real line
    ''' with a provider and both dates set; otherwise they keep their current values.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal Value() As Byte)
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            'Load settings
            moSettings.LoadFromBinary(Value)

            'Is this a realline?
            mbRealLine = CBool(moSettings.nRealLine)

            'Convert dates to TBOs
            If mbRealLine And moDP IsNot Nothing And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                ' Date.FromOADate(0) is treated as an unset date, and both dates must be set
                ' before either is converted.
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Sub

#End Region 'Settings Property

#Region "Empty Property"

    ''' <summary>
    ''' A line counts as empty only when a provider is present and the line is not selected, and
    ''' then only if an offset is zero or negative or both endpoints coincide while the timeframe
    ''' flag is clear. For example, X1 = X2 = 5 and Y1 = Y2 = 10 with a matching timeframe gives
    ''' True.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNATIVEEXCEPTIONINFO As String = String.Empty

            Try
                Dim bNotSamePeriodicity As Boolean = False
                If moDP IsNot Nothing AndAlso moSettings IsNot Nothing Then
                    ' For periods that are not time based, the flag needs both periodicity and
                    ' compression to differ. For time-based ones it is set when the provider's
                    ' periodicity is higher, or equal with a higher compression; And binds tighter
                    ' than OrElse, so that form reads a OrElse (b And c).
                    If Not moDP.Period.TimeBased Then
                        bNotSamePeriodicity = moDP.Periodicity <> moSettings.nPeriod AndAlso Not moDP.Compression = moSettings.nCompression
                    Else
                        bNotSamePeriodicity = moDP.Periodicity > moSettings.nPeriod OrElse moDP.Periodicity = moSettings.nPeriod And moDP.Compression > moSettings.nCompression
                    End If
                End If

                ' Not binds before And, and And before Or, so this reads: provider present And not
                ' selected And (X1 <= 0 Or X2 <= 0 Or (flag clear And both endpoints equal)).
                ' Without a provider the result is False.
                Return moDP IsNot Nothing And
                    (Not mbSelected And
                    (mfX1 <= 0 Or mfX2 <= 0 Or
                    Not bNotSamePeriodicity And mfX1 = mfX2 And mfY1 = mfY2))


            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

            End Try
        End Get
    End Property


#End Region 'Emtpy Property

#Region "Initialize Method"

    ''' <summary>
    ''' Binds the provider and picture; the picture is kept even when the provider is Nothing and
    ''' the method returns early. A line not yet placed takes defaults and the provider's current
    ''' timeframe and exchange, while a placed line converts its saved dates to offsets.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty


        Try
            moDP = oDP
            moPCD = oPicture

            If moDP Is Nothing Then Exit Sub

            If Not mbRealLine Then
                Dim abySettings As Object
                ' Picture defaults for this graph type supply colour, style, width and the
                ' across-timeframes flag; without them only the palette line colour is set.
                If moPCD.GetDefaultSettings(moSettings.GraphType, abySettings) = True Then
                    Call SetDefaultSettings(abySettings)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                ' The new line is tied to the timeframe it is drawn in, which GetSettings and
                ' IsEmpty compare against later.
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

                moSettings.bEnabled = True
            Else
                ' If either saved date equals Date.FromOADate(0), the line falls back to unplaced,
                ' so the next left click starts it anew.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Sub

#End Region 'Initialize Method

#Region "Others Methods"

    ''' <summary>
    ''' Hit-tests without endpoint boxes, so only the body of a placed line, or any point while the
    ''' line is unplaced, returns True. With no picture or provider the result is the default False.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Dim lSelect As enuSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Return lSelect <> enuSelect.enuSelectNone

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Caches the plot area, paints the selection marks, then draws the line through
    ''' CGraphBase.DrawTrendLine. When alerts are on and no drag is active, it also draws an alert
    ''' icon. nStartRec and nEndRec are not used. Only DrawMode is restored at the end; scale,
    ''' colour, style and width stay as set here.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            Dim nOldDraw As enuPCDDrawMode, nLineStyle As enuLineStyle
            Dim fDevX1 As Single, fDevY1 As Single

            If mbSelected Then
                DrawSelection()
            End If

            ' A zero-length line draws nothing but its selection marks, which were already painted
            ' above.
            If mfX1 = mfX2 And mfY1 = mfY2 Then Exit Sub

            'Remember old settings
            nOldDraw = moPCD.DrawMode
            nLineStyle = CType(moSettings.lLineStyle, enuLineStyle)

            'Draw
            moPCD.DrawMode = CType(IIf(mbMouseIn = True, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)
            MyBase.DrawTrendLine(moSettings.GraphType, moPCD, fOri_X, fOri_Y, fWidth, fHeight, _
                                 mfX1, mfY1, mfX2, mfY2, _
                                 nLineStyle, moSettings.lColor)

            'Draw icon if mouse is out and alerts enabled
            If mbMouseIn = False And moSettings.bAlert = True Then
                ' Icon anchor in device pixels is 4 to the right of and 1 below point 1, truncated
                ' by Fix. For example, point 1 at device (120.7, 45.2) gives (124, 46).
                fDevX1 = Fix(moPCD.XUserToDev(mfX1, mlScale) + 3 + 1)
                fDevY1 = Fix(moPCD.YUserToDev(mfY1, mlScale) + 1)
                ' Scale is reset to 0 before drawing at the device coordinates above, as
                ' DrawSelection does for its marks.
                moPCD.DrawScale = 0

                'Create texture if needed
                modGraphMain.InitTexture(moPCD, mlAlertTexture)

                'Texture it to the screen
                If moSettings.bEnabled = True Then
                    ' Enabled and disabled alerts take different source regions of the same
                    ' texture, each drawn 16 by 16 at the anchor.
                    moPCD.Texture(mlAlertTexture, -1, 1 / 64, 1 / 64, 33 / 64, 33 / 64, 0, 0, _
                        fDevX1, fDevY1, 16, 16)
                Else
                    moPCD.Texture(mlAlertTexture, -1, 33 / 64, 1 / 64, 1, 33 / 64, 0, 0, _
                        fDevX1, fDevY1, 16, 16)
                End If

            End If

            'Reset settings
            moPCD.DrawMode = nOldDraw

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True and selects the object when the click hits it, for any button; only the left
    ''' button starts a drag or places a new line.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            'Mouse Down gets the mouse up message when focus is lost
            'outside of the control. mbMouseIn should be false whenever
            'the control does not have the mouse/has been deactivated.
            If mbMouseIn = True Then
                ' Finishes a drag whose MouseUp never arrived, which erases the XOR image and
                ' fires GraphChange if the line moved, before the new hit test.
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            'Object is selected?
            Dim lSelect As enuSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            If nButton And enuMouseButtons.enuLeftButton Then

                'Remember old position in case of a move
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2

                'Track mouse button
                mnSelect = lSelect
                ' A drag starts only on a hit. For an unplaced line DoSelection returns
                ' enuSelectPoint2, so the first left click always starts dragging the second
                ' endpoint.
                mbMouseIn = mnSelect <> enuSelect.enuSelectNone

                'Track mouse position
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                'Select/Create
                If Not mbRealLine Then
                    ' Both endpoints start at the click point, so the line begins with zero length
                    ' and MouseMove stretches it by moving point 2.
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY

                    If moSettings.GraphType = enuGraphType.enuGraphTypeSupport Then
                        ' A support line's second X is pinned to the right edge of the plot area.
                        mfX2 = moPCD.XDevToUser(fOri_X + fWidth, mlScale)
                    End If
                End If
            End If

            MouseDown = lSelect <> enuSelect.enuSelectNone
            ' Selected is set after mbMouseIn, so marks drawn here use the XOR pen once a drag has
            ' started.
            Selected = lSelect <> enuSelect.enuSelectNone


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Acts only during a drag: it erases the previous image, converts the mouse position to user
    ''' units, moves the chosen part and draws again. It returns True once drawing starts, otherwise
    ''' False.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            Dim fX_Abs As Single, fY_Abs As Single

            'Tool used?
            If mbMouseIn = False Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            'Erase old
            MouseMove = True
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            'Get new coords in abstract mode (curve fitting possibility)
            Dim fSnapToHypoTrendlinePriceMagnet As Boolean = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)
            moPCD.PointDevToUser(fX, fY, fX_Abs, fY_Abs, fSnapToHypoTrendlinePriceMagnet, mlScale)

            'Drag?
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fX_Abs
                    mfY1 = fY_Abs
                    ' A support line stays horizontal: the other Y follows, and X2 is pinned to
                    ' the right edge of the plot area.
                    If moSettings.GraphType = enuGraphType.enuGraphTypeSupport Then
                        mfY2 = mfY1
                        mfX2 = moPCD.XDevToUser(fOri_X + fWidth, mlScale)
                    End If
                Case enuSelect.enuSelectPoint2
                    mfX2 = fX_Abs
                    mfY2 = fY_Abs

                    If moSettings.GraphType = enuGraphType.enuGraphTypeSupport Then
                        mfY1 = mfY2
                        mfX2 = moPCD.XDevToUser(fOri_X + fWidth, mlScale) 'try to match to the visible screen, but...keep the trailing edge if it is shy of the far right side of screen
                    End If
                Case enuSelect.enuSelectAll
                    ' The whole line shifts by the mouse movement since the last event. For
                    ' example, mfX = 10 and fX_Abs = 12 add 2 to both X values.
                    mfX1 += fX_Abs - mfX
                    mfY1 += fY_Abs - mfY
                    mfX2 += fX_Abs - mfX
                    mfY2 += fY_Abs - mfY
            End Select

            'Remember position
            mfX = fX_Abs
            mfY = fY_Abs

            'New draw
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. It erases the XOR image and clears mbMouseIn so the next Draw paints solid,
    ''' then snaps X to whole offsets and notifies the picture if anything moved. Returns True only
    ''' when a drag was active.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try

            'Tool used?
            If mbMouseIn = False Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            'Normalize points to nearest TBO
            mfX1 = CSng(Math.Round(mfX1))
            mfX2 = CSng(Math.Round(mfX2))

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mnSelect = enuSelect.enuSelectNone

            'Fire update if object was resized/moved
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Shows the trend-line settings dialog modally for this object and returns whether the dialog
    ''' reported a change; Using disposes the dialog afterwards.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty


        Try

            Using oSetDlg As New frmTrendLineSet
                oSetDlg.Initialize(CType(Me, IOTGraph), moPCD)
                oSetDlg.Text = TL("TrendLine Settings")
                oSetDlg.ShowDialog()
                DoSettings = oSetDlg.SettingsChanged
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

    ''' <summary>
    ''' Decides whether the saved line is outdated (True) for a view given by a date range and a
    ''' rectangle in offset/value units built from fX1 to fY2. A saved date outside the range, or
    ''' compression 0 or below, makes it outdated; an endpoint inside the rectangle keeps it.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim sNATIVEEXCEPTIONINFO As String = String.Empty

        Try
            Dim oMinTB As TypePoint, oMaxTB As TypePoint, dPoint1 As TypePoint, dPoint2 As TypePoint
            Dim dX1 As TypePoint, dX2 As TypePoint
            Dim bInRect1 As Boolean, bInRect2 As Boolean

            'Sanity checks
            If dMinX > dMaxX Then
                Dim dTemp As Date = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If

            'Convert boundaries to TBOs
            oMinTB.dX = Math.Min(fX1, fX2)
            oMinTB.dY = Math.Min(fY1, fY2)
            oMaxTB.dX = Math.Max(fX1, fX2)
            oMaxTB.dY = Math.Max(fY1, fY2)

            With moSettings
                'Object in display range?
                If .dX1 < dMinX Or .dX1 > dMaxX Or .dX2 < dMinX Or .dX2 > dMaxX Then Return True

                'Only leave 'daily' object on the right P&F-chart
                If .nCompression <= 0 Then Return True

                ' Across timeframes, the saved dates are mapped into the provider's own timeframe;
                ' otherwise they are mapped into the timeframe the line was drawn in.
                If .bShowAcrossTimeframes Then
                    dPoint1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    dPoint1.dY = .fY1
                    dPoint2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    dPoint2.dY = .fY2
                Else
                    dPoint1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    dPoint1.dY = .fY1
                    dPoint2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    dPoint2.dY = .fY2
                End If

                'Points in rect?
                bInRect1 = PointInRect(dPoint1, oMinTB, oMaxTB, True)
                bInRect2 = PointInRect(dPoint2, oMinTB, oMaxTB, True)
                If bInRect1 Or bInRect2 Then Return False

                'Only leave 'daily' object on the right P&F-chart
                If moSettings.GraphType = enuGraphType.enuGraphTypeSegment Then
                    If Not (bInRect1 Or bInRect2) Then
                        If (moSettings.nPeriod <> oDP.Periodicity) OrElse (moSettings.nCompression <> oDP.Compression) Then Return False
                        Return True
                    End If
                End If
            End With

            'Intersect line with rectangle
            If Not IntersectLineRect(dPoint1, dPoint2, oMinTB, oMaxTB, dX1, dX2) Then
                If (moSettings.nPeriod <> oDP.Periodicity) OrElse (moSettings.nCompression <> oDP.Compression) Then Return False
                Return True
            End If

            'Convert back
            With moSettings
                ' A crossing line is clipped: the points IntersectLineRect returns through dX1 and
                ' dX2 replace the saved dates and values, converted in the same timeframe as
                ' above. Only moSettings changes; the offset fields keep their values until
                ' SetSettings or Initialize reloads them.
                If (.bShowAcrossTimeframes) Then
                    .dX1 = oDP.ConvertTBOToDate(dX1.dX, oDP.Periodicity, oDP.Compression)
                    .fY1 = CSng(dX1.dY)
                    .dX2 = oDP.ConvertTBOToDate(dX2.dX, oDP.Periodicity, oDP.Compression)
                    .fY2 = CSng(dX2.dY)
                Else
                    .dX1 = oDP.ConvertTBOToDate(dX1.dX, .nPeriod, .nCompression)
                    .fY1 = CSng(dX1.dY)
                    .dX2 = oDP.ConvertTBOToDate(dX2.dX, .nPeriod, .nCompression)
                    .fY2 = CSng(dX2.dY)
                End If
            End With

            'points not in rect, line through rectangle = line outdated
            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                vbNewLine & _
                vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

        End Try
    End Function

#End Region 'Others Methods

#Region "Helper Methods"

    ''' <summary>
    ''' Copies only colour, style, width and the across-timeframes flag from a default blob;
    ''' timeframe, points, tag and alert settings in moSettings stay untouched.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oSettings As New CDrawSettingsTrendline

        oSettings.LoadFromBinary(abySettings)

        With moSettings
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
            .bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
        End With
    End Sub

    ''' <summary>
    ''' Draws 6 by 6 pixel boxes centred on the endpoints in device coordinates, with the XOR pen
    ''' during a drag; support lines get only the first box. Style, width and draw mode are restored
    ''' afterwards, but scale and colour stay as set here.
    ''' </summary>
    Private Sub DrawSelection()
        Dim fX1 As Single, fY1 As Single, fX2 As Single, fY2 As Single

        'Convert to device coords
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        'Draw selection marks
        Dim nOldDraw As enuPCDDrawMode = moPCD.DrawMode
        Dim nOldStyle As enuLineStyle = moPCD.LineStyle
        Dim nOldWidth As Short = moPCD.LineWidth
        moPCD.DrawMode = CType(IIf(mbMouseIn = True, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1S
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0
        'X
        moPCD.Line(enuLineFlags.B, _
            fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, _
            0, HighLightColor(moPCD.BackColor))

        If moSettings.GraphType = enuGraphType.enuGraphTypeSupport Then  'don't draw endpoint marker on horizLine selection
        Else
            moPCD.Line(enuLineFlags.B, _
                fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, _
                0, HighLightColor(moPCD.BackColor))
        End If
        moPCD.LineStyle = nOldStyle
        moPCD.LineWidth = nOldWidth
        moPCD.DrawMode = nOldDraw
    End Sub

    ''' <summary>
    ''' Hit-tests a device point in three steps: a bounding region that depends on the graph type,
    ''' then endpoint boxes of plus or minus 3 pixels, then PointOnLine with a 4 pixel tolerance.
    ''' bBoxes False skips the endpoint tests.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim lSelect As enuSelect = enuSelect.enuSelectNone

        ' An unplaced line reports point 2 wherever the click is; MouseDown uses this to start
        ' drawing, and Delete treats it as a hit.
        If mbRealLine = False Then
            Return enuSelect.enuSelectPoint2
        End If

        'Convert to device coords
        Dim fX1 As Single, fY1 As Single, fX2 As Single, fY2 As Single
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        'So feasable?
        Dim fMinX As Single, fMinY As Single, fMaxX As Single, fMaxY As Single
        Select Case moSettings.GraphType
            Case enuGraphType.enuGraphTypeSegment
                fMinX = Math.Min(fX1, fX2) - 3
                fMinY = Math.Min(fY1, fY2) - 3
                fMaxX = Math.Max(fX1, fX2) + 3
                fMaxY = Math.Max(fY1, fY2) + 3
            Case enuGraphType.enuGraphTypeSupport
                ' The support region runs from the endpoints minus 3 pixels to fOri_X + fWidth and
                ' fOri_Y + fHeight.
                fMinX = Math.Min(fX1, fX2) - 3
                fMinY = Math.Min(fY1, fY2) - 3
                fMaxX = fOri_X + fWidth
                fMaxY = fOri_Y + fHeight
            Case enuGraphType.enuGraphTypeRay
                ' A ray's region runs on each axis from point 1 toward the plot edge on the side
                ' of point 2. For example, fX1 = 100 and fX2 = 200 give X from 97 to fOri_X +
                ' fWidth, while fX2 = 50 gives fOri_X to 103.
                fMinX = IIf(fX2 > fX1, fX1 - 3, fOri_X)
                fMaxX = IIf(fX2 > fX1, fOri_X + fWidth, fX1 + 3)

                fMinY = IIf(fY2 > fY1, fY1 - 3, fOri_Y)
                fMaxY = IIf(fY2 > fY1, fOri_Y + fHeight, fY1 + 3)
            Case enuGraphType.enuGraphTypeLine
                ' A full line accepts a click anywhere in the plot area, leaving PointOnLine to
                ' decide.
                fMinX = fOri_X
                fMinY = fOri_Y
                fMaxX = fOri_X + fWidth
                fMaxY = fOri_Y + fHeight

        End Select

        ' Min and Max make the test work whichever bound is larger.
        If x >= Math.Min(fMinX, fMaxX) And x <= Math.Max(fMinX, fMaxX) And _
        (y >= Math.Min(fMinY, fMaxY) And y <= Math.Max(fMinY, fMaxY)) Then
            'Possible selection
        Else
            Return enuSelect.enuSelectNone
        End If

        'Determine selection
        If bBoxes And Math.Abs(x - fX1) <= 3 And Math.Abs(y - fY1) <= 3 Then
            lSelect = enuSelect.enuSelectPoint1
        ElseIf bBoxes And Math.Abs(x - fX2) <= 3 And Math.Abs(y - fY2) <= 3 Then
            lSelect = enuSelect.enuSelectPoint2
        ElseIf PointOnLine(x, y, fX1, fY1, fX2, fY2, 4) Then
            lSelect = enuSelect.enuSelectAll
        End If

        DoSelection = lSelect
    End Function
#End Region 'Helper Methods


#Region "PREVIOUSLY PUBLIC PROPERTIES ADDED HERE TO MAKE BACKWARD COMPATIBLE"
    ''' <summary>
    ''' Reads and writes moSettings.sTemplate; the setter, unlike the getter, has no exception
    ''' filter.
    ''' </summary>
    Public Property Template() As String ' preseve for backward compatibility
        Get
            Dim sNATIVEEXCEPTIONINFO As String = String.Empty
            Try

                Template = moSettings.sTemplate

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNATIVEEXCEPTIONINFO)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
                    vbNewLine & _
                    vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVEEXCEPTIONINFO, False)

            End Try
        End Get
        Set(value As String)
            moSettings.sTemplate = value
        End Set
    End Property
#End Region


    Public Sub New()
        ' Settings exist from construction, so property calls and SetSettings work before
        ' Initialize.
        moSettings = New CDrawSettingsTrendline
        ' -1: the alert texture is not loaded yet (InitTexture).
        mlAlertTexture = -1
    End Sub

End Class
