' Implements a chart drawing object, a rectangle given by two opposite corners in chart user
' coordinates, where X is a bar offset and Y a price, with an optional inside-range mode that adds
' dotted midlines, a date and price label and interior hit-testing. Initialize binds the picture
' and data provider and either applies default appearance for a new drawing or turns stored dates
' back into bar offsets. Mouse input goes through DoSelection, which decides whether a corner, an
' edge or the whole shape is grabbed. MouseMove and MouseUp erase the old outline by drawing it
' again in the not-XOR pen, update the corners, and redraw. GetSettings and SetSettings pass
' everything through moSettings, converting X between bar offsets and dates.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports EldeLin
Imports OSUtility.modGraphUtils
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass exposes the class to COM under these class and interface GUIDs, so COM clients that
''' already use them only keep binding while the values stay unchanged.
''' </summary>
<ComClass("F53058F3-CE1E-483F-AAC3-47381A32E7FE", "A8ECCEF8-CC0F-489B-918D-8C851CE556C0")> _
Public Class CDrawRectangle
    Inherits CGraphBase

    ''' <summary>
    ''' Which part of the rectangle a mouse press grabbed: Point1 is the corner at (mfX1, mfY1),
    ''' Point2 the opposite corner at (mfX2, mfY2), and All moves every corner together.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectAll = 3
    End Enum

    ''' <summary>
    ''' Drawing surface set in Initialize; most methods return at once while it is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Part being dragged, set on a left-button MouseDown and reset to None by MouseUp.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Backing field of Selected; when True, Draw also paints the corner handles and IsEmpty
    ''' reports False.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the first corner has been placed; while False, DoSelection returns Point2 for
    ''' any point, so the first press and drag stretches the second corner away from the click. It
    ''' is saved as nRealLine.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True while a drag is in progress. Draw and DrawSelection then use the not-XOR pen, so
    ''' drawing the same shape twice restores the pixels, and MouseMove and MouseUp ignore input
    ''' while it is False.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Persisted settings, created in the constructor so that every method can use it before
    ''' Initialize or SetSettings runs.
    ''' </summary>
    Private moSettings As CDrawSettingsRectangle

    ''' <summary>
    ''' Corner coordinates in user units: X is a bar offset, turned into dates for storage, and Y is
    ''' a price.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single

    ''' <summary>
    ''' Snapshot of the corners taken at MouseDown; MouseUp compares against it to decide whether to
    ''' report a change.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    ''' <summary>
    ''' Last mouse position in user units, used as the reference point when the whole rectangle is
    ''' moved.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single

    ''' <summary>
    ''' Chart area last passed to Draw or MouseDown; MouseMove and MouseUp redraw with these values
    ''' because their own arguments are not used for drawing.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single
    Private mfDistance As Single
    Private mfRec1 As Single
    Private mfRec2 As Single

    ''' <summary>
    ''' Inside-range mode: it changes the reported Type, draws with LineIntoMargin plus dotted
    ''' midlines, lets interior clicks move the shape, and yields nine graph points instead of four.
    ''' </summary>
    Private mbInRange As Boolean
    '+++ VERSION 1.1 +++
    ' BugID: 86
    ' Date:  22 May 2014
    ' Resolution: Draw Rectangle Line When cursor on edge
    ' --- END VERSION 1.1 ---

    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        ' Filled by FilterNativeException, which runs as the Catch filter before the stack
        ' unwinds; exceptions the filter rejects are not caught here and reach the caller.
        Dim sNativeInfo As String = String.Empty
        Try

            Dim oldDrawMode As enuPCDDrawMode
            Dim oldLineStyle As enuLineStyle
            ' Five entries (0 to 4), with the last equal to the first, so the four segments from i
            ' to i + 1 close the outline.
            Dim fX(4) As Single
            Dim fY(4) As Single
            Dim i As Integer

            ' Nothing can be drawn without a surface and a data provider, or with no records
            ' loaded.
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub
            ' Remember the area so that later mouse handlers can erase and redraw at the same
            ' place.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            ' Handles are drawn first; DrawSelection sets and restores its own pen state.
            If mbSelected Then DrawSelection()

            oldDrawMode = moPCD.DrawMode
            oldLineStyle = moSettings.lLineStyle
            ' While dragging, the not-XOR pen lets the next identical Draw call erase this one,
            ' which is how MouseMove removes the previous outline; otherwise the pen copies its
            ' colour normally.
            moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawNotXorPen, enuPCDDrawMode.enuDrawCopyPen)
            ' A nonzero DrawScale makes the surface read coordinates in user units; it is set back
            ' to 0 on exit because DrawSelection draws in device units.
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = oldLineStyle
            moPCD.LineWidth = moSettings.lLineWidth
            ' The first condition implies the second, so the labels appear whenever the settings'
            ' graph type is inside range, whether or not a drag is active.
            If (mbMouseIn AndAlso moSettings.GraphType = enuGraphType.enuGraphTypeInsideRange) _
            OrElse moSettings.GraphType = enuGraphType.enuGraphTypeInsideRange Then

                Dim dDate As DateTime
                Dim fHeightText As Single

                ' The labels sit at the second corner: the date of the bar at mfX2, with CInt
                ' rounding the offset to a whole bar, and the price.
                dDate = moDP.TradePeriodPC.ConvertTBOToDate(CInt(mfX2))

                ' Height of one text line in user Y units. Subtracting the converted device 0
                ' removes the axis offset, so only the scaled height is left.
                fHeightText = moPCD.YDevToUser(moPCD.TextHeight("A"), mlScale) - moPCD.YDevToUser(0, mlScale)
                ' Flipping the sign makes the labels stack in the opposite direction when the
                ' second corner lies below the first in price.
                If mfY1 > mfY2 Then fHeightText = -fHeightText
                ' Intraday periods add a time line, so labels step 0.5, 1.5 and 2.5 line heights
                ' from the corner; other periods use only the date and price lines at 0.5 and 1.5.
                If moDP.Period.Intraday Then
                    moPCD.Text(dDate.ToShortDateString, mfX2, mfY2 - 0.5 * fHeightText, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatCenter)
                    moPCD.Text(dDate.ToLongTimeString, mfX2, mfY2 - 1.5 * fHeightText, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatCenter)
                    moPCD.Text((Math.Round(mfY2, 2)).ToString, mfX2, mfY2 - 2.5 * fHeightText, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatCenter)
                Else
                    moPCD.Text(dDate.ToShortDateString, mfX2, mfY2 - fHeightText / 2, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatCenter)
                    moPCD.Text((Math.Round(mfY2, 2)).ToString, mfX2, mfY2 - 1.5 * fHeightText, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatCenter)
                End If

            End If
            ' Both corners at one point leave no outline to draw (the labels above are already
            ' drawn), so only scale and draw mode are restored.
            If mfX1 = mfX2 And mfY1 = mfY2 Then
                moPCD.DrawScale = 0
                moPCD.DrawMode = oldDrawMode
                Exit Sub
            End If

            fX(0) = mfX1
            fX(1) = mfX2
            fX(2) = mfX2
            fX(3) = mfX1
            fX(4) = mfX1
            fY(0) = mfY1
            fY(1) = mfY1
            fY(2) = mfY2
            fY(3) = mfY2
            fY(4) = mfY1

            ' Inside-range mode draws through LineIntoMargin and adds a dotted horizontal and a
            ' dotted vertical line through the centre, for example through (15, 105) for corners
            ' (10, 100) and (20, 110).
            If mbInRange Then
                For i = 0 To 3
                    moPCD.LineIntoMargin(0, fX(i), fY(i), fX(i + 1), fY(i + 1), moSettings.lColor)
                Next i
                moPCD.LineStyle = enuLineStyle.enuLineStyleDot
                moPCD.LineIntoMargin(0, mfX1, (mfY1 + mfY2) / 2, mfX2, (mfY1 + mfY2) / 2, moSettings.lColor)
                moPCD.LineIntoMargin(0, (mfX1 + mfX2) / 2, mfY1, (mfX1 + mfX2) / 2, mfY2, moSettings.lColor)
            Else
                For i = 0 To 3
                    moPCD.Line(0, fX(i), fY(i), fX(i + 1), fY(i + 1), 0, moSettings.lColor)
                Next i
            End If

            ' Restores the shared surface state so that other drawings on the same picture are not
            ' affected.
            moPCD.DrawScale = 0
            moPCD.DrawMode = oldDrawMode

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            ' The exception is logged and swallowed; the method returns as if it had finished.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sNativeInfo As String = String.Empty
        Try

            ' Maps a property id to its value. Unknown ids return 0, and a caught exception leaves
            ' the function's default result Nothing.
            Select Case nPropId
                Case enuProperty.enuPropLineStyle
                    GetProperties = moSettings.lLineStyle
                Case enuProperty.enuPropLineWidth
                    GetProperties = moSettings.lLineWidth
                Case enuProperty.enuPropColor
                    GetProperties = moSettings.lColor
                Case enuProperty.enuPropX1
                    If Not moDP Is Nothing Then
                        ' X values are returned as dates converted with the stored period,
                        ' compression and show-across flag; without a data provider the current
                        ' time is returned.
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case enuProperty.enuPropX2
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case enuProperty.enuPropY1
                    GetProperties = mfY1
                Case enuProperty.enuPropY2
                    GetProperties = mfY2
                Case enuProperty.enuPropTag
                    GetProperties = moSettings.lTag
                Case enuProperty.enuPropGraphType
                    GetProperties = moSettings.GraphType
                Case enuProperty.enuPropChartZone
                    GetProperties = moSettings.nChartZone
                Case enuProperty.enuPropPeriod
                    GetProperties = moSettings.nPeriod
                Case enuProperty.enuPropCompression
                    GetProperties = moSettings.nCompression
                Case enuProperty.enuPropExchange
                    GetProperties = moSettings.sTPExchange
                Case enuProperty.enuPropShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                Case enuProperty.enuPropGraphPoints
                    ' Four corner points, or nine in inside-range mode, in user coordinates.
                    GetProperties = GraphPoints()
                Case enuProperty.enuPropProtected
                    GetProperties = False
                Case enuProperty.enuPropInRange
                    GetProperties = moSettings.InRange
                Case Else
                    GetProperties = 0
            End Select

            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Public Overrides Function GetSettings() As Byte()

        Dim sNativeInfo As String = String.Empty
        Try

            ' An empty drawing yields Nothing.
            If IsEmpty Then Return Nothing

            If Not moDP Is Nothing Then
                ' Dates are refreshed only when the loaded data has the periodicity and
                ' compression the drawing was made with; otherwise the dates stored earlier are
                ' kept.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                ' Prices are stored whenever a data provider exists, whatever the timeframe.
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' SetSettings reads this back as True for any nonzero value.
            moSettings.nRealLine = mbRealLine
            Return moSettings.WriteToBinary()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            Exit Function

        End Try

    End Function

    Public Overrides Function GetTag() As Object

        Dim sNativeInfo As String = String.Empty
        Try

            GetTag = moSettings.lTag

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            Exit Function

        End Try

    End Function

    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

        Dim sNativeInfo As String = String.Empty
        Dim abyTemp As Object
        Try

            ' Both references are stored before the checks, so the fields hold the arguments even
            ' when the method returns early.
            moDP = oDP
            moPCD = oPicture

            If moDP Is Nothing Then Exit Sub
            If oPicture Is Nothing Then Exit Sub

            ' New drawing: take the picture's defaults for this graph type when it has them,
            ' otherwise only the palette line colour, then record the current data's period,
            ' compression and exchange.
            If Not mbRealLine Then
                ' we are adding a new instance of graph
                If moPCD.GetDefaultSettings(moSettings.GraphType, abyTemp) Then
                    SetDefaultSettings(abyTemp)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' Restored drawing: both dates must differ from the OLE zero date to count as set.
                ' If either is unset, the drawing is treated as new, so the next press places the
                ' first corner again.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                ' Empty only when a data provider exists, the drawing is not selected, and either
                ' X is at or below 0 or both corners coincide. For example, mfX1 = 0 gives empty;
                ' with no data provider the result is False.
                IsEmpty = Not moDP Is Nothing And Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
                Exit Property

            End Try
        End Get
    End Property

    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As DateTime, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try

            ' This drawing never reports itself outdated, whatever range is passed.
            IsOutdated = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            Exit Function

        End Try

    End Function

    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
                                        ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try

            Dim nSelect As enuSelect

            ' The area is stored before the checks, so later redraws use the latest chart size.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' A drag still marked active, for example after a lost mouse-up, is finished first so
            ' its outline is committed before a new hit-test.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If
            ' Hit-test against the corners as they are before this press changes anything.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            ' Bitwise test of the button mask: only a press that includes the left button starts a
            ' drag.
            If nButton And enuMouseButtons.enuLeftButton Then
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mnSelect = nSelect
                ' A drag begins only when something was hit.
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)
                ' Anchor for whole-shape moves, in user units.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                ' The first press of a new drawing puts both corners on the click point;
                ' DoSelection returned Point2 in that state, so the drag then pulls out the second
                ' corner.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            ' The return value tells the caller whether this drawing took the press; the Selected
            ' setter redraws the handles only when the state changes.
            MouseDown = (nSelect <> enuSelect.enuSelectNone)
            Selected = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
                                        ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim fTempX As Single
        Dim fTempY As Single
        Dim sNativeInfo As String = String.Empty
        Try

            Dim bMagnet As Boolean
            ' Moves are handled only during a drag started by MouseDown.
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            MouseMove = True
            ' clear previous graphic
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' PriceMagnet snapping applies only while a single corner is dragged, never when the
            ' whole shape moves.
            bMagnet = (moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2))
            ' Converts the device point into user units in fTempX and fTempY, snapping when
            ' bMagnet is True.
            moPCD.PointDevToUser(fX, fY, fTempX, fTempY, bMagnet, mlScale)
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fTempX
                    mfY1 = fTempY
                Case enuSelect.enuSelectPoint2
                    mfX2 = fTempX
                    mfY2 = fTempY
                ' The whole shape moves by the delta since the last event. For example, a previous
                ' mfX of 10 and a new fTempX of 12 add 2 to both X corners.
                Case enuSelect.enuSelectAll
                    mfX1 = mfX1 + fTempX - mfX
                    mfY1 = mfY1 + fTempY - mfY
                    mfX2 = mfX2 + fTempX - mfX
                    mfY2 = mfY2 + fTempY - mfY
            End Select
            ' The new position becomes the reference for the next delta.
            mfX = fTempX
            mfY = fTempY
            ' draw
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
                                      ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try

            ' Releases outside a drag, or without a surface or data, are ignored and return False.
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' clear previous graphic
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Clearing the flag first makes the next Draw use the copy pen, so the final outline
            ' stays on screen.
            mbMouseIn = False
            ' X snaps to whole bars with banker's rounding: 12.6 becomes 13 and 12.5 becomes 12. Y
            ' keeps its fractional price.
            mfX1 = Math.Round(mfX1)
            mfX2 = Math.Round(mfX2)
            ' draw
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone
            ' GraphChange is raised only when a corner differs from the MouseDown snapshot, so a
            ' click without movement reports nothing.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then moPCD.GraphChange(Me)
            MouseUp = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                ' The symbol is appended only when a data provider is bound.
                Dim sName As String = "CDrawRectangle: "
                If Not moDP Is Nothing Then sName = sName + moDP.Symbol
                Name = sName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
                Exit Property

            End Try
        End Get
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Selected = mbSelected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim bRedraw As Boolean
            ' Handles are redrawn only on a real change of state.
            bRedraw = (mbSelected <> Value)
            mbSelected = Value
            If bRedraw Then DrawSelection()
        End Set
    End Property

    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Dim sNativeInfo As String = String.Empty
        Dim bRedraw As Boolean
        Try

            ' Value is converted implicitly under Option Strict Off, so a value that cannot be
            ' converted lands in the Catch.
            Select Case nPropId
                Case enuProperty.enuPropLineStyle
                    moSettings.lLineStyle = Value
                Case enuProperty.enuPropLineWidth
                    moSettings.lLineWidth = Value
                Case enuProperty.enuPropColor
                    moSettings.lColor = Value
                Case enuProperty.enuPropX1
                    ' The date is turned into a bar offset using the stored timeframe; it is
                    ' ignored without a data provider.
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case enuProperty.enuPropX2
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case enuProperty.enuPropY1
                    mfY1 = Value
                Case enuProperty.enuPropY2
                    mfY2 = Value
                Case enuProperty.enuPropTag
                    moSettings.lTag = Value
                Case enuProperty.enuPropInRange
                    ' The field and the settings copy are set together so that drawing and saving
                    ' agree.
                    mbInRange = Value
                    moSettings.InRange = Value
                    ' Added for VERSION 1.1,  BugID: 86, Date: 22 May 2014
                Case enuProperty.enuPropGraphType
                    moSettings.GraphType = Value
                Case enuProperty.enuPropChartZone
                    moSettings.nChartZone = Value
                Case enuProperty.enuPropPeriod
                    moSettings.nPeriod = Value
                Case enuProperty.enuPropCompression
                    moSettings.nCompression = Value
                Case enuProperty.enuPropExchange
                    moSettings.sTPExchange = Value
                Case enuProperty.enuPropShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = Value
                    ' Of all the ids, only the show-across flag triggers a GraphChange
                    ' notification.
                    bRedraw = True
                Case enuProperty.enuPropRealLine
                    mbRealLine = Value
                ' These ids are accepted and have no effect.
                Case enuProperty.enuPropGraphPoints
                Case enuProperty.enuPropProtected
                Case enuProperty.enuPropWidth
                Case enuProperty.enuPropHeight
            End Select
            If bRedraw And Not moPCD Is Nothing Then moPCD.GraphChange(Me)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Dim sNativeInfo As String = String.Empty
        Try

            ' Load every stored value first, then rebuild the corners from dates only for a placed
            ' drawing with both dates set and data available; otherwise the current corners are
            ' kept.
            moSettings.LoadFromBinary(oValue)
            mbRealLine = (moSettings.nRealLine <> 0)
            If mbRealLine And Not moDP Is Nothing And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides Sub SetTag(ByVal oValue As Object)

        Dim sNativeInfo As String = String.Empty
        Try

            moSettings.lTag = oValue

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                ' The reported type follows mbInRange, not the GraphType held in the settings.
                If mbInRange Then
                    Type = enuGraphType.enuGraphTypeInsideRange
                Else
                    Type = enuGraphType.enuGraphTypeRectangle
                End If

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
                Exit Property

            End Try
        End Get
    End Property

    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' The hit-test skips the corner handles, so edges (and the interior in inside-range
            ' mode) count. Before the first corner is placed, DoSelection returns Point2, so this
            ' returns True anywhere.
            Delete = (DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False) <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)

        End Try

    End Function

    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try

            ' Initialize the settings form and show it
#If _NO_MENUS = 0 Then
            ' The shared settings form is shown modally with a title chosen by mode; the result is
            ' its SettingsChanged flag. When _NO_MENUS is nonzero, no form is shown and False is
            ' returned.
            Dim frmX As frmTrendLineSet = New frmTrendLineSet

            frmX.Initialize(Me, moPCD)
            If mbInRange Then
                frmX.Text = TL("Inside Range Settings")
            Else
                frmX.Text = TL("Rectangle Line Settings")
            End If
            frmX.ShowDialog()
            DoSettings = frmX.SettingsChanged
            frmX.Dispose()
#End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            Exit Function

        End Try

    End Function

    Private Sub DrawSelection()

        Dim fX As Single
        Dim fX1 As Single
        Dim fY As Single
        Dim fY1 As Single

        Dim oldDrawMode As enuPCDDrawMode
        Dim oldLineStyle As enuLineStyle
        Dim oldLineWidth As Short

        ' Handles are drawn in device units, which is why DrawScale is set to 0 below.
        fX = moPCD.XUserToDev(mfX1, mlScale)
        fY = moPCD.YUserToDev(mfY1, mlScale)
        fX1 = moPCD.XUserToDev(mfX2, mlScale)
        fY1 = moPCD.YUserToDev(mfY2, mlScale)

        oldDrawMode = moPCD.DrawMode
        oldLineStyle = moPCD.LineStyle
        oldLineWidth = moPCD.LineWidth
        ' The same pen rule as Draw applies, so handles drawn during a drag are erased along with
        ' the outline.
        moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawNotXorPen, enuPCDDrawMode.enuDrawCopyPen)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor

        moPCD.DrawScale = 0
        If mbInRange Then
            ' Squares from -3 to +3 device units around each corner, the same tolerance
            ' DoSelection uses to grab a corner, coloured by HighLightColor from the background
            ' colour.
            moPCD.LineIntoMargin(enuLineFlags.B, fX - 3, fY - 3, fX + 3, fY + 3, HighLightColor(moPCD.BackColor))
            moPCD.LineIntoMargin(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, HighLightColor(moPCD.BackColor))
        Else
            moPCD.Line(enuLineFlags.B, fX - 3, fY - 3, fX + 3, fY + 3, 0, HighLightColor(moPCD.BackColor))
            moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
        End If
        ' Style, width and draw mode are restored for other users of the surface.
        moPCD.LineStyle = oldLineStyle
        moPCD.LineWidth = oldLineWidth
        moPCD.DrawMode = oldDrawMode
    End Sub

    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        ' Defaults are read into a separate object so that only colour, line style, line width and
        ' the show-across flag are copied; geometry and timeframe stay unchanged.
        Dim oSettings As CDrawSettingsRectangle
        oSettings = New CDrawSettingsRectangle
        oSettings.LoadFromBinary(abySettings)
        With moSettings
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
            .bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
        End With
    End Sub
    '+++ VERSION 1.1 +++
    ' BugID: 86
    ' Date:  22 May 2014
    ' Resolution: Draw Rectangle Line When cursor on edge
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect

        ' set default value
        DoSelection = enuSelect.enuSelectNone

        ' Before the first corner is placed, any point selects the second corner, so the initial
        ' drag sizes the rectangle.
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPoint2
            Exit Function
        End If

        Dim x1 As Single
        Dim x2 As Single
        Dim y1 As Single
        Dim y2 As Single
        Dim v_x1 As Single
        Dim v_x2 As Single
        Dim h_y1 As Single
        Dim h_y2 As Single

        ' Hit-testing works in device units so that the pixel tolerances below do not depend on
        ' chart scale.
        x1 = moPCD.XUserToDev(mfX1, mlScale)
        y1 = moPCD.YUserToDev(mfY1, mlScale)
        x2 = moPCD.XUserToDev(mfX2, mlScale)
        y2 = moPCD.YUserToDev(mfY2, mlScale)

        ' h_y1 and h_y2 hold the horizontal extent of the chart area and v_x1 and v_x2 the
        ' vertical extent; Min and Max accept either ordering.
        h_y1 = fOri_X
        h_y2 = fOri_X + fWidth
        v_x1 = fOri_Y
        v_x2 = fOri_Y + fHeight

        '---------------------------------------------------------------
        'Check if mouse coords (x,y) are within the chart area
        If Not (x >= Math.Min(h_y1, h_y2) And x <= Math.Max(h_y1, h_y2) And (y >= Math.Min(v_x1, v_x2) And y <= Math.Max(v_x1, v_x2))) Then Exit Function
        '---------------------------------------------------------------
        If bBoxes And Math.Abs(x - x1) <= 3 And Math.Abs(y - y1) <= 3 Then
            ' Corners are tested within a square tolerance of 3 in each axis. The first corner is
            ' checked first, so it wins when both corners overlap.
            DoSelection = enuSelect.enuSelectPoint1
        ElseIf bBoxes And Math.Abs(x - x2) <= 3 And Math.Abs(y - y2) <= 3 Then
            DoSelection = enuSelect.enuSelectPoint2
        Else

            '---------------------------------
            'Check Rectangle lines
            If PointOnSegment(x, y, x1, y1, x2, y1, 4) _
                OrElse PointOnSegment(x, y, x2, y1, x2, y2, 4) _
                OrElse PointOnSegment(x, y, x1, y2, x2, y2, 4) _
                OrElse PointOnSegment(x, y, x1, y1, x1, y2, 4) Then
                ' Any of the four edges within 4 device units grabs the whole shape. For example,
                ' with corners (100, 50) and (200, 150), a press at (150, 52) lies on the top
                ' edge.
                DoSelection = enuSelect.enuSelectAll
            End If

            '---------------------------------
            If mbInRange Then
                ' if we click on the inside
                Dim r1 As TypePoint
                Dim r2 As TypePoint
                Dim p As TypePoint

                ' In inside-range mode, a press anywhere inside the corner box also grabs the
                ' whole shape.
                r1.dX = x1
                r1.dY = y1
                r2.dX = x2
                r2.dY = y2
                p.dX = x
                p.dY = y
                If PointInRect(p, r1, r2, True) Then
                    DoSelection = enuSelect.enuSelectAll
                Else
                End If
            Else
            End If
        End If

        Exit Function

    End Function
    ' --- END VERSION 1.1 ---

    Public Property InRange() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                ' Reads mbInRange directly, not the copy kept in the settings.
                InRange = mbInRange

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
                Exit Property

            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' The field and the settings copy are kept in step; nothing is redrawn here.
            mbInRange = Value
            moSettings.InRange = Value
        End Set
    End Property

    Private Function GraphPoints() As System.Drawing.PointF()
        Dim oPoints() As System.Drawing.PointF
        ' Inside range gives a 3 by 3 grid in three columns, mfX1, the X midpoint and mfX2, each
        ' with rows mfY1, the Y midpoint and mfY2 (the middle column runs in reverse); ReDim with
        ' bound 8 makes nine elements.
        If mbInRange Then
            ReDim oPoints(8)
            oPoints(0) = New System.Drawing.PointF(mfX1, mfY1)
            oPoints(1) = New System.Drawing.PointF(mfX1, (mfY1 + mfY2) / 2)
            oPoints(2) = New System.Drawing.PointF(mfX1, mfY2)
            oPoints(3) = New System.Drawing.PointF((mfX1 + mfX2) / 2, mfY2)
            oPoints(4) = New System.Drawing.PointF((mfX1 + mfX2) / 2, (mfY1 + mfY2) / 2)
            oPoints(5) = New System.Drawing.PointF((mfX1 + mfX2) / 2, mfY1)
            oPoints(6) = New System.Drawing.PointF(mfX2, mfY1)
            oPoints(7) = New System.Drawing.PointF(mfX2, (mfY1 + mfY2) / 2)
            oPoints(8) = New System.Drawing.PointF(mfX2, mfY2)
        Else
            ' Otherwise the four corners in outline order.
            ReDim oPoints(3)
            oPoints(0) = New System.Drawing.PointF(mfX1, mfY1)
            oPoints(1) = New System.Drawing.PointF(mfX2, mfY1)
            oPoints(2) = New System.Drawing.PointF(mfX2, mfY2)
            oPoints(3) = New System.Drawing.PointF(mfX1, mfY2)
        End If
        Return oPoints
    End Function

    Public Sub New()
        ' The settings exist from construction, so SetSettings can run before Initialize.
        moSettings = New CDrawSettingsRectangle
    End Sub

End Class
