' Draws a Fibonacci extension study on a chart and lets the user place, drag and save it. The
' study is three anchor points, with X in bar-offset units from ConvertDateToTBO and Y as a price.
' Initialize and SetSettings turn stored dates into X offsets. GetSettings and GetProperties turn
' them back into dates. MouseDown starts a drag, each MouseMove erases the old image with an XOR
' redraw and paints the new one, and MouseUp ends the drag and reports the change to the picture
' through GraphChange. Draw calls CalculateLines to derive six level prices from the ratios before
' it paints the horizontal levels, their labels and the dashed line from point 1 to point 2.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices
Imports OSGraphs.modGraphMain

''' <summary>
''' The two GUIDs set the COM class and interface identities, so COM clients that bind to them
''' depend on these exact values.
''' </summary>
<ComClass("B380E4B0-247A-4D07-83B9-6E47B0DE4DA3", "B2E799E2-AC48-4EF2-B1E6-73EBB8397E68")> _
Public Class CDrawFibonacciExt
    Inherits CGraphBase


    ''' <summary>
    ''' Identifies what a hit test found: one of the three anchor handles, the whole study (a hit on
    ''' a level line), or nothing. Callers turn it into a Boolean with CBool, so enuSelectNone = 0
    ''' must stay the only value that means no hit.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectPoint3 = 3
        enuSelectAll = 4
    End Enum

    'Local variable(s) to hold property value(s)
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Part being dragged; set on a left-button MouseDown and reset to enuSelectNone in MouseUp.
    ''' MouseMove uses it to decide which coordinates to move.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Whether the handles are shown; both Draw and the Selected setter paint them through
    ''' DrawSelection.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' Becomes True once point 1 has been placed by a click or a saved study with all three dates
    ''' has been loaded. It is saved as nRealLine. While False, DoSelection reports every click as a
    ''' hit on point 2.
    ''' </summary>
    Private mbRealLine As Boolean

    ''' <summary>
    ''' True only while a drag is in progress. It switches every drawing routine to the XOR pen, so
    ''' painting the same image twice erases it.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Persistent appearance, timeframe and stored point data; created in New, so it is never
    ''' Nothing after construction.
    ''' </summary>
    Private moSettings As CDrawSettingsFibonacciExt

    ''' <summary>
    ''' Anchor coordinates in user units: X is a bar offset, Y is a price. They are rounded to whole
    ''' bars only for points 1 and 2, in MouseUp.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfX3 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    Private mfY3 As Single

    'Used for undo when mouse moves outside window
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfX3Orig As Single
    Private mfY3Orig As Single
    ''' <summary>
    ''' Last pointer position in user units. An enuSelectAll drag moves the three points by the
    ''' change from this position.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    ''' <summary>
    ''' Origin and size of the chart area from the last Draw or MouseDown. MouseMove and MouseUp
    ''' reuse them, because they must redraw with the same geometry.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Level prices filled by CalculateLines; same length and order as mafRatios. DoSelection reads
    ''' the values left by the latest Draw.
    ''' </summary>
    Private mafY() As Single
    Private mafRatios() As Single
    ''' <summary>
    ''' False while point 3 still follows point 2 automatically in CalculateLines. It becomes True
    ''' at the end of the first drag or when stored points are loaded.
    ''' </summary>
    Private mbEditing As Boolean


    ''' <summary>
    ''' The mouse handlers call Draw twice per change with the XOR pen, so the second call erases
    ''' the first. Both calls must paint exactly the same pixels, which means nothing here may
    ''' depend on state that changes between them.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                              ByVal fWidth As Single, ByVal fHeight As Single, _
                              ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim nDrawMode As enuPCDDrawMode
        Dim nOldLineStyle As enuLineStyle
        Dim nIndex As Integer
        Dim sError As String = String.Empty

        Try

            ' There is nothing to draw without a picture and a data provider, or when the data has
            ' no records.
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            ' Kept for the redraws that MouseMove and MouseUp make later without new geometry.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Handles are drawn before the degenerate-shape checks, so a selected study still
            ' shows its handles when its lines are skipped.
            If mbSelected = True Then
                DrawSelection()
            End If


            ' Once editing, all three points must be distinct. Before that, point 3 is derived
            ' from point 2, so only points 1 and 2 are compared. For example, points 1 and 2 both
            ' at (10, 50) draw no lines.
            If mbEditing Then
                If (mfX1 = mfX2 And mfY1 = mfY2) Or (mfX2 = mfX3 And mfY2 = mfY3) Or (mfX1 = mfX3 And mfY1 = mfY3) Then Exit Sub
            Else
                If (mfX1 = mfX2 And mfY1 = mfY2) Then Exit Sub
            End If

            ' The draw mode is saved here and restored at the end, because the picture is shared
            ' with other drawings.
            nDrawMode = moPCD.DrawMode
            nOldLineStyle = moSettings.lLineStyle
            ' XOR pen while dragging, so the next identical call erases this image; copy pen
            ' otherwise, for a lasting image.
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
            moPCD.DrawScale = mlScale

            'actual trendline
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nOldLineStyle
            moPCD.LineWidth = moSettings.lLineWidth
            ' Must run before the loop so that mafY reflects the current points, including point 3
            ' when it still follows point 2.
            CalculateLines()

            ' For each level, the price label is placed left of X2 and the ratio as a percentage
            ' right of X3, with a horizontal line from X2 to X3 at the level price.
            For nIndex = 0 To mafY.Length - 1
                DrawLabel(FormatPrice(mafY(nIndex)), mfX2, mafY(nIndex), True)
                DrawLabel(Format(mafRatios(nIndex) * 100, "") & "%", mfX3, mafY(nIndex), False)
                moPCD.Line(0, mfX2, mafY(nIndex), mfX3, mafY(nIndex), 0, moSettings.lColor)
            Next

            ' The line from point 1 to point 2 shows the measured move. It is always dashed,
            ' whatever line style the settings hold.
            moPCD.LineStyle = enuLineStyle.enuLineStyleDash
            moPCD.Line(0, mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)

            ' Returns the picture to device scale and to the saved draw mode for the drawings that
            ' follow.
            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Sub


    ''' <summary>
    ''' Maps a property ID to a setting or an anchor value. X values are returned as dates through
    ''' ConvertTBOToDate, or the current time when no data is bound. Unknown IDs return 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sError As String = String.Empty

        Try

            Select Case nPropId
                Case enuPCDPropertyID.enuPCDLineStyle
                    GetProperties = moSettings.lLineStyle
                    Exit Function

                Case enuPCDPropertyID.enuPCDLineWidth
                    GetProperties = moSettings.lLineWidth
                    Exit Function

                Case enuPCDPropertyID.enuPCDForeColor
                    GetProperties = moSettings.lColor
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphX1
                    ' A bar offset can only be turned into a date with a data provider, so without
                    ' one the current time is returned instead.
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, _
                                                         moDP, _
                                                         moSettings.bShowAcrossTimeframes, _
                                                         moSettings.nPeriod, _
                                                         moSettings.nCompression)
                    Else
                        GetProperties = Now()
                    End If
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphX2
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, _
                                                         moDP, _
                                                         moSettings.bShowAcrossTimeframes, _
                                                         moSettings.nPeriod, _
                                                         moSettings.nCompression)
                    Else
                        GetProperties = Now()
                    End If
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphX3
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX3, _
                                                         moDP, _
                                                         moSettings.bShowAcrossTimeframes, _
                                                         moSettings.nPeriod, _
                                                         moSettings.nCompression)
                    Else
                        GetProperties = Now()
                    End If
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphY1
                    GetProperties = mfY1
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphY2
                    GetProperties = mfY2
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphY3
                    GetProperties = mfY3
                    Exit Function

                Case enuPCDPropertyID.enuPCDTag
                    GetProperties = moSettings.lTag
                    Exit Function

                Case enuPCDPropertyID.enuPCDGraphType
                    GetProperties = moSettings.GraphType
                    Exit Function

                Case enuPCDPropertyID.enuPCDChartZone
                    GetProperties = moSettings.nChartZone
                    Exit Function

                Case enuPCDPropertyID.enuPCDPeriod
                    GetProperties = moSettings.nPeriod
                    Exit Function
                Case enuPCDPropertyID.enuPCDCompression
                    GetProperties = moSettings.nCompression
                    Exit Function

                Case enuPCDPropertyID.enuPCDTradeExchange
                    GetProperties = moSettings.sTPExchange
                    Exit Function
                Case enuPCDPropertyID.enuPCDShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                    Exit Function

                Case Else
                    GetProperties = 0

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Function


    ''' <summary>
    ''' Serialises the study for saving. It returns Nothing for an empty study. Dates are refreshed
    ''' only when the data's periodicity and compression match the stored ones, so a study viewed on
    ''' another timeframe keeps the dates it was saved with. Prices are copied whenever data is
    ''' bound.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()

        Dim sError As String = String.Empty

        Try

            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If Not moDP Is Nothing Then
                If moDP.Periodicity = moSettings.nPeriod AndAlso _
                    moDP.Compression = moSettings.nCompression Then

                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX3 = ConvertTBOToDate(mfX3, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If

                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
                moSettings.fY3 = mfY3

            End If

            ' SetSettings reads this back with CBool, where any nonzero byte means True.
            moSettings.nRealLine = CByte(mbRealLine)

            GetSettings = moSettings.WriteToBinary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function


    ''' <summary>
    ''' The tag is stored only in the settings, so it is saved and loaded with them.
    ''' </summary>
    Public Overrides Function GetTag() As Object

        Dim sError As String = String.Empty

        Try

            GetTag = moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function


    ''' <summary>
    ''' Binds the picture and data. A new study takes default appearance from the picture, or only
    ''' the palette line colour, and records the current periodicity, compression and exchange as
    ''' its own timeframe. A loaded study converts its three stored dates into X offsets, or falls
    ''' back to new-study behaviour when any of them is unset.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim vDefault As Object

        Dim sError As String = String.Empty

        Try

            moDP = oDP
            moPCD = oPicture

            ' The picture is kept even without data, but no settings are touched, so Initialize
            ' can run again once data exists.
            If moDP Is Nothing Then Exit Sub

            If Not mbRealLine Then
                ' Only appearance and the across-timeframes flag come from the defaults, through
                ' SetDefaultSettings; the timeframe is always taken from the current data below.
                If moPCD.GetDefaultSettings(moSettings.GraphType, vDefault) Then
                    SetDefaultSettings(CType(vDefault, Byte()))
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' The zero OLE Automation date marks an unset point, and all three must be set
                ' before any of them is used.
                If moSettings.dX1 <> DateTime.FromOADate(0) And _
                   moSettings.dX2 <> DateTime.FromOADate(0) And _
                   moSettings.dX3 <> DateTime.FromOADate(0) Then

                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfX3 = ConvertDateToTBO(moSettings.dX3, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                    mfY3 = moSettings.fY3
                    ' Loaded points count as edited, so CalculateLines keeps the stored point 3
                    ' instead of deriving it from point 2.
                    mbEditing = True
                Else
                    mbRealLine = False
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub


    ''' <summary>
    ''' Starts a drag. It ends any drag still open, hit-tests the click, and on the left button
    ''' saves the current points so MouseUp can detect a change. On the first click of a new study
    ''' it places point 1 at the cursor; DoSelection reports enuSelectPoint2, so the drag that
    ''' follows moves point 2.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, _
                                        ByVal nShift As enuKeyMasks, _
                                        ByVal fX As Single, _
                                        ByVal fY As Single, _
                                        ByVal fOri_X As Single, _
                                        ByVal fOri_Y As Single, _
                                        ByVal fWidth As Single, _
                                        ByVal fHeight As Single) As Boolean

        Dim nSelection As enuSelect
        Dim sError As String = String.Empty

        Try

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' A drag that never got its MouseUp is closed first, so its XOR image is erased and
            ' the pen mode matches mbMouseIn.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            nSelection = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            ' The button value is a bit mask, so this is True for any combination that includes
            ' the left button.
            If (nButton And enuMouseButtons.enuLeftButton) = CInt(enuMouseButtons.enuLeftButton) Then
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mfX3Orig = mfX3
                mfY3Orig = mfY3
                mnSelect = nSelection
                ' Any result other than enuSelectNone starts a drag.
                mbMouseIn = CBool(mnSelect)

                ' Seeds the reference position for moves by delta in MouseMove.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                'always use 1st point
                If Not mbRealLine Then
                    ' Only the first click of a new study reaches here. From now on DoSelection
                    ' does a real hit test.
                    mbRealLine = True
                    mfX1 = mfX
                    mfY1 = mfY
                End If
            End If

            ' Setting Selected repaints the handles only when the selected state actually changes.
            MouseDown = CBool(nSelection)
            Selected = CBool(nSelection)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function


    ''' <summary>
    ''' Runs only during a drag. It erases the current XOR image, moves the selected part to the
    ''' converted pointer position, and paints it again. A whole-study move shifts all three points
    ''' by the change since the last event: from (100, 20.0) to (103, 20.5), each X gains 3 and each
    ''' Y gains 0.5.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, _
                                        ByVal nShift As enuKeyMasks, _
                                        ByVal fX As Single, _
                                        ByVal fY As Single, _
                                        ByVal fOri_X As Single, _
                                        ByVal fOri_Y As Single, _
                                        ByVal fWidth As Single, _
                                        ByVal fHeight As Single) As Boolean

        Dim fNewX As Single
        Dim fNewY As Single
        Dim bMagnetOn As Boolean
        Dim sError As String = String.Empty

        Try

            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            MouseMove = True

            'se a linha não tem tamanho zero, desenha com xor para apagar da tela
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            'verifica se o magnetismo está ativado somente se o usuário está 
            'tentando mexer em um dos pontos da linha de tendência
            bMagnetOn = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or _
                                               mnSelect = enuSelect.enuSelectPoint2 Or _
                                               mnSelect = enuSelect.enuSelectPoint3)

            ' Returns the user-unit position through fNewX and fNewY; with bMagnetOn the picture
            ' may adjust it to a nearby price.
            moPCD.PointDevToUser(fX, fY, fNewX, fNewY, bMagnetOn, mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fNewX
                    mfY1 = fNewY

                Case enuSelect.enuSelectPoint2
                    mfX2 = fNewX
                    mfY2 = fNewY

                Case enuSelect.enuSelectPoint3
                    mfX3 = fNewX
                    mfY3 = fNewY

                Case enuSelect.enuSelectAll
                    mfX1 += fNewX - mfX
                    mfY1 += fNewY - mfY
                    mfX2 += fNewX - mfX
                    mfY2 += fNewY - mfY
                    mfX3 += fNewX - mfX
                    mfY3 += fNewY - mfY
            End Select
            ' The reference moves with the pointer, so each event adds only its own step.
            mfX = fNewX
            mfY = fNewY

            ' Paints the new position with the XOR pen, ready to be erased by the next move.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag. It erases the XOR image while mbMouseIn is still True, then clears it so the
    ''' next Draw uses the copy pen. It snaps points 1 and 2 to whole bars and paints the lasting
    ''' image. GraphChange is raised only when some coordinate differs from the values saved in
    ''' MouseDown.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, _
                                      ByVal nShift As enuKeyMasks, _
                                      ByVal fX As Single, _
                                      ByVal fY As Single, _
                                      ByVal fOri_X As Single, _
                                      ByVal fOri_Y As Single, _
                                      ByVal fWidth As Single, _
                                      ByVal fHeight As Single) As Boolean

        Dim sError As String = String.Empty

        Try

            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' This must come before mbMouseIn is cleared, because only an XOR draw erases the drag
            ' image.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            ' Math.Round rounds halves to the nearest even number, so 12.5 gives 12 and 13.5 gives
            ' 14; 12.6 gives 13. X3 is left unrounded.
            mfX1 = CSng(Math.Round(mfX1))
            mfX2 = CSng(Math.Round(mfX2))

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone
            ' From here on point 3 keeps its own position and no longer follows point 2.
            mbEditing = True

            ' The comparison uses the rounded values, so a drag that ends on the starting bar and
            ' price raises no change.
            If mfX1Orig <> mfX1 Or _
               mfX2Orig <> mfX2 Or _
               mfY1Orig <> mfY1 Or _
               mfY2Orig <> mfY2 Or _
               mfX3Orig <> mfX3 Or _
               mfY3Orig <> mfY3 Then

                moPCD.GraphChange(Me)
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Display name built from the class name and the bound symbol, or an empty symbol without
    ''' data.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sError As String = String.Empty

            Try

                Name = "CDrawFibonacciExt: " & IIf(moDP Is Nothing, "", moDP.Symbol)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property


    Public Overrides Property Selected() As Boolean
        Get
            Dim sError As String = String.Empty

            Try

                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim bChanged As Boolean

            ' Handles are redrawn only when the state actually changes.
            bChanged = Not (mbSelected = Value)
            mbSelected = Value
            If bChanged Then DrawSelection()

        End Set
    End Property

    ''' <summary>
    ''' Writes one property into the settings or the anchors. X values are converted from dates and
    ''' ignored when no data is bound. Only a change of the across-timeframes flag notifies the
    ''' picture through GraphChange. The window-handle IDs and unknown IDs are accepted and ignored.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Dim bChanged As Boolean
        Dim sError As String = String.Empty

        Try

            Select Case nPropId

                Case enuPCDPropertyID.enuPCDLineStyle
                    moSettings.lLineStyle = CType(Value, enuLineStyle)

                Case enuPCDPropertyID.enuPCDLineWidth
                    moSettings.lLineWidth = CShort(Value)

                Case enuPCDPropertyID.enuPCDForeColor
                    moSettings.lColor = CInt(Value)

                Case enuPCDPropertyID.enuPCDGraphX1
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)

                Case enuPCDPropertyID.enuPCDGraphX2
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)

                Case enuPCDPropertyID.enuPCDGraphX3
                    If Not moDP Is Nothing Then mfX3 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)

                Case enuPCDPropertyID.enuPCDGraphY1
                    mfY1 = CSng(Value)

                Case enuPCDPropertyID.enuPCDGraphY2
                    mfY2 = CSng(Value)

                Case enuPCDPropertyID.enuPCDGraphY3
                    mfY3 = CSng(Value)

                Case enuPCDPropertyID.enuPCDTag
                    moSettings.lTag = CInt(Value)

                Case enuPCDPropertyID.enuPCDGraphType
                    moSettings.GraphType = CType(Value, enuGraphType)

                Case enuPCDPropertyID.enuPCDChartZone
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)

                Case enuPCDPropertyID.enuPCDPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)

                Case enuPCDPropertyID.enuPCDCompression
                    moSettings.nCompression = CShort(Value)

                Case enuPCDPropertyID.enuPCDTradeExchange
                    moSettings.sTPExchange = CStr(Value)

                Case enuPCDPropertyID.enuPCDShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bChanged = True

                Case enuPCDPropertyID.enuPCDInnerHWND

                Case enuPCDPropertyID.enuPCDOuterHWND

            End Select

            If bChanged And Not moPCD Is Nothing Then moPCD.GraphChange(Me)


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads saved settings. Points are restored only when the study was placed and all three dates
    ''' are set and data is bound. Without data, mbRealLine stays True, so a later Initialize
    ''' restores the points.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Dim sError As String = String.Empty

        Try

            moSettings.LoadFromBinary(oValue)
            mbRealLine = CBool(moSettings.nRealLine)

            If mbRealLine And Not moDP Is Nothing And _
               moSettings.dX1 <> DateTime.FromOADate(0) And _
               moSettings.dX2 <> DateTime.FromOADate(0) AndAlso _
               moSettings.dX3 <> DateTime.FromOADate(0) Then

                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfX3 = ConvertDateToTBO(moSettings.dX3, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
                mfY3 = moSettings.fY3
                mbEditing = True
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' CInt is applied to the value, so it must convert to an Integer.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oValue As Object)

        Dim sError As String = String.Empty

        Try

            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fixed type constant; GetProperties reports the type stored in the settings instead.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sError As String = String.Empty

            Try

                Type = enuGraphType.enuGraphTypeFibonacciExt

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Hit test for deletion that ignores the handles (bBoxes False), so only a pointer on a level
    ''' line counts. For a study that has not been placed yet, DoSelection reports point 2, so this
    ''' returns True.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim nSelection As enuSelect
        Dim sError As String = String.Empty

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            nSelection = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)

            Return CBool(nSelection)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Opens the settings dialog modally and returns whether the dialog reported changes; the form
    ''' is disposed after it closes.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Dim frmSettings As frmTrendLineSet
        Dim sError As String = String.Empty

        Try

            frmSettings = New frmTrendLineSet
            frmSettings.Initialize(Me, moPCD)
            frmSettings.Text = TL("Fibonacci Extensions Study Settings")
            frmSettings.ShowDialog()
            DoSettings = frmSettings.SettingsChanged
            frmSettings.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' True only when data is bound, the study is not selected, and its shape is degenerate: X1 or
    ''' X2 at or below zero, X3 negative, or any two points equal. Without data it is False.
    ''' GetSettings returns Nothing when it is True.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                IsEmpty = Not moDP Is Nothing And (Not mbSelected And _
                          (mfX1 <= 0 Or mfX2 <= 0 Or mfX3 < 0 Or (mfX1 = mfX2 And mfY1 = mfY2) Or (mfX2 = mfX3 And mfY2 = mfY3) Or (mfX1 = mfX3 And mfY1 = mfY3)))

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Decides whether the stored study lies outside a window given as a date range and a
    ''' bar-offset and price rectangle. Any stored date outside the range, or a compression at or
    ''' below zero, gives True. If any anchor, converted with the data's timeframe, falls inside the
    ''' rectangle, the answer is False. Otherwise the segment from point 2 to point 3 is tested
    ''' against the rectangle.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim bX1Inside As Boolean
        Dim bX2Inside As Boolean
        Dim bX3Inside As Boolean

        Dim tStart As TypePoint
        Dim tEnd As TypePoint
        Dim tClipTrendLineP1 As TypePoint
        Dim tClipTrendLineP2 As TypePoint
        Dim tOri As TypePoint
        Dim tEnd2 As TypePoint
        Dim tEnd3 As TypePoint
        Dim dTmp As Date
        Dim sError As String = String.Empty

        Try

            ' The range may arrive reversed; the dates are swapped so later checks can assume
            ' dMinX <= dMaxX.
            If dMinX > dMaxX Then
                dTmp = dMinX
                dMinX = dMaxX
                dMaxX = dTmp
            End If

            ' Corners are normalised so PointInRect always gets the minimum and maximum corners,
            ' whatever order the caller used.
            tOri.dX = Math.Min(fX1, fX2)
            tOri.dY = Math.Min(fY1, fY2)

            tEnd.dX = Math.Max(fX1, fX2)
            tEnd.dY = Math.Max(fY1, fY2)

            With moSettings

                'métodos sempre são retas
                If .dX1 < dMinX Or .dX1 > dMaxX Or _
                   .dX2 < dMinX Or .dX2 > dMaxX Or _
                   .dX3 < dMinX Or .dX3 > dMaxX Then Return True
                If .nCompression <= 0 Then Return True

                ' Across timeframes, stored dates are placed on the data's current bars; otherwise
                ' they use the timeframe the study was drawn on.
                If .bShowAcrossTimeframes Then

                    tStart.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    tStart.dY = .fY1
                    tEnd2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    tEnd2.dY = .fY2
                    tEnd3.dX = oDP.ConvertDateToTBO(.dX3, oDP.Periodicity, oDP.Compression)
                    tEnd3.dY = .fY3
                Else
                    tStart.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    tStart.dY = .fY1
                    tEnd2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    tEnd2.dY = .fY2
                    tEnd3.dX = oDP.ConvertDateToTBO(.dX3, .nPeriod, .nCompression)
                    tEnd3.dY = .fY3
                End If

                bX1Inside = PointInRect(tStart, tOri, tEnd, True)
                bX2Inside = PointInRect(tEnd2, tOri, tEnd, True)
                bX3Inside = PointInRect(tEnd3, tOri, tEnd, True)

                'se algum ponto está dentro, não está fora.... ;-)
                If bX1Inside Or bX2Inside Or bX3Inside Then Return False

            End With

            ' Only the segment from point 2 to point 3 is intersected with the rectangle; the line
            ' from point 1 is not checked.
            If Not IntersectLineRect(tEnd2, tEnd3, tOri, tEnd, tClipTrendLineP1, tClipTrendLineP2) Then
                ' A study drawn on another timeframe is kept (False) even when its segment misses
                ' the rectangle.
                If moSettings.nPeriod <> oDP.Periodicity OrElse _
                   moSettings.nCompression <> oDP.Compression Then Return False
                Return True
            End If

            ' As a side effect, the stored points 2 and 3 are rewritten with the clipped segment
            ' ends. Their bar offsets are truncated with CInt before conversion back to dates.
            With moSettings
                If .bShowAcrossTimeframes Then
                    .dX2 = oDP.ConvertTBOToDate(CInt(tClipTrendLineP1.dX), oDP.Periodicity, oDP.Compression)
                    .dX3 = oDP.ConvertTBOToDate(CInt(tClipTrendLineP2.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX2 = oDP.ConvertTBOToDate(CInt(tClipTrendLineP1.dX), .nPeriod, .nCompression)
                    .dX3 = oDP.ConvertTBOToDate(CInt(tClipTrendLineP2.dX), .nPeriod, .nCompression)
                End If

                .fY2 = CSng(tClipTrendLineP1.dY)
                .fY3 = CSng(tClipTrendLineP2.dY)
            End With

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Paints a square handle spanning 3 device units on each side of each anchor, in a colour
    ''' derived from the background. It works in device units with DrawScale 0 and uses the XOR pen
    ''' while dragging, so handles erase together with the lines. Line style, width and draw mode
    ''' are restored afterwards.
    ''' </summary>
    Private Sub DrawSelection()

        Dim fX1 As Single
        Dim fX2 As Single
        Dim fY1 As Single
        Dim nDrawMode As enuPCDDrawMode
        Dim nOldLineStyle As enuLineStyle
        Dim nOldLineWidth As Short
        Dim fX3 As Single
        Dim fY2 As Single
        Dim fY3 As Single

        ' Anchors are converted to device units so the handle size stays fixed in pixels whatever
        ' the chart scale.
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)
        fX3 = moPCD.XUserToDev(mfX3, mlScale)
        fY3 = moPCD.YUserToDev(mfY3, mlScale)
        nDrawMode = moPCD.DrawMode
        nOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0
        moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.Line(enuLineFlags.B, fX3 - 3, fY3 - 3, fX3 + 3, fY3 + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nDrawMode

    End Sub

    ''' <summary>
    ''' Copies only appearance and the across-timeframes flag from the default bytes; points,
    ''' timeframe and tag stay as they are.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oSettings As New CDrawSettingsFibonacciExt

        oSettings.LoadFromBinary(abySettings)
        With moSettings
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
            .bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
        End With

    End Sub

    ''' <summary>
    ''' Hit test in device units. A study that has not been placed always reports point 2. Otherwise
    ''' a click must fall inside the chart rectangle. The handles are tested in the order 1, 2, 3
    ''' within 3 units, and the first match wins when handles overlap. Failing that, each level is
    ''' tested as a horizontal segment from X2 to X3 with a tolerance of 4.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect

        Dim fX1 As Single
        Dim fX2 As Single
        Dim fY1 As Single
        Dim nOldSelect As enuSelect
        Dim fTmpY As Single
        Dim nIndex As Integer
        Dim bClick As Boolean
        Dim fX3 As Single
        Dim fY2 As Single
        Dim fY3 As Single

        nOldSelect = enuSelect.enuSelectNone

        If Not mbRealLine Then
            'As Long as we only got 1 point we can't be sure if user
            'wants to select on Retracement or remove DrawRealTime Projection
            'so wait until we got 2nd point to worry about deleting !
            nOldSelect = enuSelect.enuSelectPoint2
            Return nOldSelect
        End If

        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)
        fX3 = moPCD.XUserToDev(mfX3, mlScale)
        fY3 = moPCD.YUserToDev(mfY3, mlScale)

        ' Min and Max allow a negative width or height: origin 100 with width -50 accepts x from
        ' 50 to 100.
        bClick = x >= (Math.Min(fOri_X, (fOri_X + fWidth))) And _
                 x <= (Math.Max(fOri_X, (fOri_X + fWidth))) And _
                 y >= (Math.Min(fOri_Y, (fOri_Y + fHeight))) And _
                 y <= (Math.Max(fOri_Y, (fOri_Y + fHeight)))

        'If not inside object don't check nuthing !
        If bClick Then

            If bBoxes And Math.Abs(x - fX1) <= 3 And _
               Math.Abs(y - fY1) <= 3 Then

                nOldSelect = enuSelect.enuSelectPoint1

            ElseIf bBoxes And Math.Abs(x - (fX2)) <= 3 And _
                   Math.Abs(y - (fY2)) <= 3 Then

                nOldSelect = enuSelect.enuSelectPoint2

            ElseIf bBoxes And Math.Abs(x - (fX3)) <= 3 And _
                   Math.Abs(y - (fY3)) <= 3 Then

                nOldSelect = enuSelect.enuSelectPoint3

            Else

                ' Uses mafY as the last CalculateLines left it, so level hits follow the most
                ' recent Draw.
                For nIndex = 0 To mafY.Length - 1
                    fTmpY = moPCD.YUserToDev(mafY(nIndex), mlScale)

                    'Exit if Select object is found
                    If PointOnSegment(x, y, fX2, fTmpY, fX3, fTmpY, 4) Then
                        nOldSelect = enuSelect.enuSelectAll
                        Exit For
                    End If
                Next

            End If

        End If

        Return nOldSelect

    End Function

    ''' <summary>
    ''' Derives the level prices. The move is Y2 minus Y1, and each level is Y3 plus ratio times
    ''' that move. With Y1 100, Y2 110 and Y3 105 the move is 10, and the levels are 108.82, 110,
    ''' 111.18, 115, 118.82 and 121.18.
    ''' </summary>
    Private Sub CalculateLines()

        Dim fDiff As Single
        Dim nIndex As Integer
        Dim fCurY As Single

        fDiff = mfY2 - mfY1

        ' Before the first edit, point 3 follows point 2: same price, placed 50 device units to
        ' the right.
        If Not mbEditing Then
            mfY3 = mfY2
            ' Subtracting two conversions gives the user-unit width of 50 device units, so the
            ' axis offset cancels.
            mfX3 = mfX2 + (moPCD.XDevToUser(50, mlScale) - moPCD.XDevToUser(0, mlScale))
        End If

        'Recalculate
        fCurY = mfY3
        For nIndex = 0 To mafY.Length - 1
            mafY(nIndex) = fCurY + mafRatios(nIndex) * fDiff
        Next

    End Sub

    ''' <summary>
    ''' Draws one label offset from a point by 2 device units, converted to user units. The price
    ''' label goes left of the point and the percentage label goes right of it. Text is drawn at
    ''' DrawScale 0 from device coordinates, and the caller's scale is restored afterwards.
    ''' </summary>
    Private Sub DrawLabel(ByVal sLabel As String, ByVal fX As Single, ByVal fY As Single, _
                          ByVal bShowAtLeft As Boolean)

        Dim nOldScale As Integer
        Dim fX1 As Single
        Dim fX0 As Single
        Dim fY1 As Single
        Dim fY0 As Single

        fX0 = Math.Abs(moPCD.XDevToUser(2, mlScale) - moPCD.XDevToUser(0, mlScale))
        fY0 = Math.Abs(moPCD.YDevToUser(2, mlScale) - moPCD.YDevToUser(0, mlScale))
        ' The vertical offset is negative when point 1 lies left of point 2 and positive
        ' otherwise, so which side of the line the labels sit on depends on the direction of the
        ' study.
        fY0 = Math.Abs(fY0) * CSng(IIf(mfX1 < mfX2, -1, 1))
        nOldScale = moPCD.DrawScale
        moPCD.DrawScale = 0

        If bShowAtLeft Then
            fX1 = moPCD.XUserToDev(fX - fX0, mlScale)
            fY1 = moPCD.YUserToDev(fY + fY0, mlScale)
            moPCD.Text(sLabel, fX1, fY1, 0, 0, moPCD.Palette(enuPCDPalette.enuPalGraphText), Nothing, enuTextFormat.enuTextFormatLeft)
        Else
            fX1 = moPCD.XUserToDev(fX + fX0, mlScale)
            fY1 = moPCD.YUserToDev(fY + fY0, mlScale)
            moPCD.Text(sLabel, fX1, fY1, 0, 0, moPCD.Palette(enuPCDPalette.enuPalGraphText), Nothing, enuTextFormat.enuTextFormatRight)
        End If
        moPCD.DrawScale = nOldScale

    End Sub

    ''' <summary>
    ''' Chooses decimals from the lower of the first two prices: below 3 gives four decimals, below
    ''' 10 gives three, anything else gives two. With Y1 1.25 and Y2 1.40 every level is shown with
    ''' four decimals, for example 1.3073.
    ''' </summary>
    Private Function FormatPrice(ByVal fPrice As Single) As String
        Dim fMinY As Single
        Dim sFormat As String

        fMinY = Math.Min(mfY1, mfY2)

        If fMinY < 3 Then
            sFormat = "0.0000"
        ElseIf fMinY < 10 Then
            sFormat = "0.000"
        Else
            sFormat = "0.00"
        End If

        FormatPrice = Format(fPrice, sFormat)

    End Function
    Public Sub New()
        moSettings = New CDrawSettingsFibonacciExt
        ' Fibonacci extension levels, as parts of the move from point 1 to point 2.
        mafRatios = New Single() {0.382F, 0.5F, 0.618F, 1, 1.382F, 1.618F}
        ' Upper bound Length - 1 gives mafY the same length as mafRatios; CalculateLines, Draw and
        ' DoSelection index both arrays together.
        ReDim mafY(mafRatios.Length - 1)
    End Sub

End Class
