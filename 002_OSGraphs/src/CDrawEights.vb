' Draws and edits an eights study or a Fibonacci retracement on a chart: a diagonal between two
' user-placed points, plus horizontal levels that split the price span into nDivideBy equal parts.
' The live point coordinates sit in mfX1/mfY1/mfX2/mfY2, with X as TBO positions and Y as prices.
' Everything that is persisted sits in moSettings, and GetSettings, SetSettings and Initialize
' convert X between TBO positions and dates. Initialize has to supply the picture and data
' provider first, because Draw, Delete and the mouse handlers return early without them. MouseDown
' hit-tests through DoSelection and starts a drag, MouseMove and MouseUp erase and repaint in an
' inverting mode, and MouseUp reports real changes through GraphChange.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modDeclares
Imports EldeLin.modOTError
Imports EldeLin.COTDPBase
Imports OSUtility.modGraphUtils
Imports OSGraphs.modGraphMain

''' <summary>
''' The ComClass attribute fixes the class and interface GUIDs that COM clients bind to, so changing
''' them breaks existing registrations.
''' </summary>
<Microsoft.VisualBasic.ComClass("76110B3F-6603-4FEE-9058-A9B1D5F110F8", "605BB92F-F240-4C02-91D6-F01DE3AB536B")> _
Public Class CDrawEights
    Inherits CGraphBase

#Region " Variables "
    ''' <summary>
    ''' Extra property ids for GetProperties and SetProperties, numbered 50 to 57 in declaration
    ''' order. They are matched in the same Select Case as the enuOGProp and enuGDProp ids, where
    ''' the first Case with an equal value wins.
    ''' </summary>
    Public Enum enuEightsProp As Integer 'Starts at 50
        enuEightsPropDivideBy = 50
        enuEightsPropExtendLines
        enuEightsPropPriceLabels
        enuEightsPropWidth
        enuEightsPropAlertLine
        enuEightsPropAlertAutoCalc
        enuEightsPropAlertAbove
        enuEightsPropSubtype
    End Enum
    ''' <summary>
    ''' Values held in moSettings.nScaleType. Only Percentage changes behaviour here: Draw then
    ''' shows every level label except the one at point 1 as a percentage of mfY1.
    ''' </summary>
    Public Enum enuScaleType
        enuScaleTypeAbsValue = 11
        enuScaleTypePercentage = 12
    End Enum

    ''' <summary>
    ''' Result of a hit test, and during a drag the part MouseMove changes. Point1 and Point2 move
    ''' one end, Width1 and Width2 are the handles at the right end of the point-1 and point-2
    ''' levels when lines are not extended, and All moves the whole study.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone
        enuSelectPoint1
        enuSelectPoint2
        enuSelectWidth1
        enuSelectWidth2
        enuSelectAll
    End Enum

    ''' <summary>
    ''' Drawing surface handed over by Initialize; every draw, coordinate conversion, palette lookup
    ''' and GraphChange notification goes through it.
    ''' </summary>
    Private moPCD As IOTPicture

    ''' <summary>
    ''' Texture handle passed to InitTexture and then used for the alert icon in Draw.
    ''' </summary>
    Private mlAlertTexture As Integer
    ''' <summary>
    ''' Stays False until the first left click places both points; SetSettings, Initialize and
    ''' GetSettings carry it through moSettings.nRealLine.
    ''' </summary>
    Private mbRealLine As Boolean 'Determines if the line has been fully defined
    ''' <summary>
    ''' True from a left-button MouseDown that hit the study until MouseUp. While it is set, Draw
    ''' and DrawSelection paint in the inverting mode and Draw leaves out the alert icon.
    ''' </summary>
    Private mbMouseIn As Boolean

    ''' <summary>
    ''' Part being dragged; MouseDown sets it and MouseUp resets it to None.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Backing field of Selected. While it is True, IsEmpty reports empty only when nDivideBy is 0.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' Point 1 and point 2 in user units: X as TBO positions produced by ConvertDateToTBO, Y as
    ''' prices.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    ''' <summary>
    ''' Snapshot taken at MouseDown so that MouseUp can tell whether the drag changed anything
    ''' before resetting the alert line and calling GraphChange.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfWidthOrig As Single
    ''' <summary>
    ''' Last mouse position in user units. MouseMove applies only the change since this position and
    ''' then updates it, so a movement is never added twice.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single

    'Drawing Area
    Private mfOri_X As Single
    ''' <summary>
    ''' Together with mfOri_X, the drawing area cached by Draw and MouseDown. MouseMove and MouseUp
    ''' replay it when they redraw, instead of using their own area arguments.
    ''' </summary>
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Everything persisted or exposed as a property. GetSettings serialises it with WriteToBinary
    ''' and SetSettings reloads it with LoadFromBinary.
    ''' </summary>
    Private moSettings As CDrawSettingsEights
#End Region

#Region " Interface: IOTGraph "
    ''' <summary>
    ''' Builds a display name from a fixed prefix and, once a data provider is set, its Symbol.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeExceptInfo As String = String.Empty
            Dim sName As String

            Try
                sName = "CDrawEights: "
                If moDP IsNot Nothing Then
                    sName &= moDP.Symbol
                End If
                Name = sName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
                ' Only exceptions accepted by FilterNativeException are caught; the native
                ' information handed to the filter is appended to the logged stack trace. The same
                ' pattern repeats in the public members, and a caught exception leaves a
                ' function's result at its default.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Maps a property id to a value from moSettings or from the point fields. X values come back
    ''' as dates converted from TBO positions with the stored timeframe, or as the current time when
    ''' no provider is set. Y values come back unchanged, and unknown ids return Nothing.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sNativeExceptInfo As String = String.Empty

        Try
            Select Case nPropId
                Case enuOGProp.enuPGrID : GetProperties = moSettings.nChartZone
                Case enuOGProp.enuTimeFr : GetProperties = moSettings.nPeriod
                Case enuOGProp.enuCompression : GetProperties = moSettings.nCompression
                Case enuOGProp.enuTPExchange : GetProperties = moSettings.sTPExchange
                Case enuOGProp.enuShowMultiTF : GetProperties = moSettings.bShowAcrossTimeframes
                Case enuOGProp.enuScalingType : GetProperties = moSettings.nScaleType

                Case enuGDProp.enuLineStyle : GetProperties = moSettings.lLineStyle
                Case enuGDProp.enuLineWidth : GetProperties = moSettings.lLineWidth
                Case enuGDProp.enuColor : GetProperties = moSettings.lColor
                Case enuGDProp.enuTag : GetProperties = moSettings.lTag

                Case enuGDProp.enuX1 : If moDP IsNot Nothing Then GetProperties = modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression) Else GetProperties = Now
                Case enuGDProp.enuX2 : If moDP IsNot Nothing Then GetProperties = modGraphMain.ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression) Else GetProperties = Now
                Case enuGDProp.enuY1 : GetProperties = mfY1
                Case enuGDProp.enuY2 : GetProperties = mfY2

                Case enuEightsProp.enuEightsPropDivideBy : GetProperties = moSettings.nDivideBy
                Case enuEightsProp.enuEightsPropExtendLines : GetProperties = moSettings.bExtendLines
                Case enuEightsProp.enuEightsPropPriceLabels : GetProperties = moSettings.bPriceLabels
                Case enuEightsProp.enuEightsPropWidth : GetProperties = moSettings.fWidth
                Case enuGDProp.enuAlertOn : GetProperties = moSettings.bAlert
                Case enuGDProp.enuAlertEnabled : GetProperties = moSettings.bAlertEnabled
                Case enuEightsProp.enuEightsPropAlertLine : GetProperties = moSettings.nAlertLine
                Case enuEightsProp.enuEightsPropAlertAutoCalc : GetProperties = moSettings.bAutoCalcAlert
                Case enuEightsProp.enuEightsPropAlertAbove : GetProperties = moSettings.bAlertAbove
                Case enuEightsProp.enuEightsPropSubtype : GetProperties = moSettings.nSubType
                ' enuScalingType and enuScaleType both read nScaleType, so either id reports the
                ' same value.
                Case enuOGProp.enuScaleType : GetProperties = moSettings.nScaleType
                Case Else
                    GetProperties = Nothing
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Stores the value into the matching setting or point field, relying on Option Strict Off for
    ''' the conversion from Object. Only a change of the multi-timeframe flag, or an alert flag that
    ''' actually flips, sets bUpdate and so reaches GraphChange.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim bUpdate As Boolean
        Dim sNativeExceptInfo As String = String.Empty

        Try
            Select Case nPropID
                Case enuOGProp.enuPGrID : moSettings.nChartZone = Value
                Case enuOGProp.enuTimeFr : moSettings.nPeriod = Value
                Case enuOGProp.enuCompression : moSettings.nCompression = Value
                Case enuOGProp.enuTPExchange : moSettings.sTPExchange = Value
                Case enuOGProp.enuScalingType : moSettings.nScaleType = Value
                Case enuOGProp.enuShowMultiTF : moSettings.bShowAcrossTimeframes = Value : bUpdate = True

                Case enuGDProp.enuLineStyle : moSettings.lLineStyle = Value
                Case enuGDProp.enuLineWidth : moSettings.lLineWidth = Value
                Case enuGDProp.enuColor : moSettings.lColor = Value
                Case enuGDProp.enuTag : moSettings.lTag = Value

                ' Incoming dates become TBO positions under the stored timeframe; without a data
                ' provider the value is dropped.
                Case enuGDProp.enuX1 : If moDP IsNot Nothing Then mfX1 = modGraphMain.ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case enuGDProp.enuX2 : If moDP IsNot Nothing Then mfX2 = modGraphMain.ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case enuGDProp.enuY1 : mfY1 = Value
                Case enuGDProp.enuY2 : mfY2 = Value

                Case enuEightsProp.enuEightsPropDivideBy : moSettings.nDivideBy = Value
                Case enuEightsProp.enuEightsPropExtendLines : moSettings.bExtendLines = Value
                Case enuEightsProp.enuEightsPropPriceLabels : moSettings.bPriceLabels = Value
                Case enuEightsProp.enuEightsPropWidth : moSettings.fWidth = Value
                ' bUpdate is computed before the assignment, so it compares the old flag with the
                ' new one; setting the same value again does not notify.
                Case enuGDProp.enuAlertOn : bUpdate = moSettings.bAlert <> CBool(Value) : moSettings.bAlert = Value
                Case enuGDProp.enuAlertEnabled : moSettings.bAlertEnabled = Value
                Case enuEightsProp.enuEightsPropAlertLine : moSettings.nAlertLine = Value
                Case enuEightsProp.enuEightsPropAlertAutoCalc : moSettings.bAutoCalcAlert = Value
                Case enuEightsProp.enuEightsPropAlertAbove : moSettings.bAlertAbove = Value
                Case enuEightsProp.enuEightsPropSubtype
                    moSettings.nSubType = Value
                    ' Choosing Fibonacci forces eight divisions, which IsValidLine depends on
                    ' because it keeps only level indices 0, 3, 4, 5 and 8. With Y1 = 100 and Y2 =
                    ' 180 the drawn levels are 100, 130, 140, 150 and 180.
                    If moSettings.nSubType = enuGraphType.enuGraphTypeFibonacciRetracement Then
                        moSettings.nDivideBy = 8
                    End If
                Case enuOGProp.enuScaleType : moSettings.nScaleType = Value
            End Select

            If bUpdate And moPCD IsNot Nothing Then
                moPCD.GraphChange(Me)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns moSettings.lTag, the same field that the enuTag property id reads and writes.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sNativeExceptInfo As String = String.Empty

        Try
            GetTag = moSettings.lTag
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sNativeExceptInfo As String = String.Empty

        Try
            moSettings.lTag = Value
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the stored subtype, so one class serves both the eights and the Fibonacci variant.
    ''' </summary>
    Public Overrides ReadOnly Property [Type]() As enuGraphType
        Get
            Dim sNativeExceptInfo As String = String.Empty

            Try
                [Type] = moSettings.nSubType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
            End Try
        End Get
    End Property
    Public Overrides Property Selected() As Boolean
        Get
            Dim sNativeExceptInfo As String = String.Empty

            Try
                ' This reports the stored mbSelected flag, also after MouseUp ends a drag.
                Selected = mbSelected
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' The setter redraws the handles through DrawSelection only when the flag actually
            ' changes.
            Dim bChanged As Boolean

            bChanged = mbSelected <> Value
            mbSelected = Value
            If bChanged Then
                DrawSelection()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing for an empty study; otherwise it refreshes moSettings from the live fields
    ''' and serialises it. Dates are refreshed only when the provider shows the stored periodicity
    ''' and compression, so viewing the study on another timeframe leaves its anchor dates alone.
    ''' Prices are refreshed whenever a provider is set.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sNativeExceptInfo As String = String.Empty

        Try
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If
            If moDP IsNot Nothing Then
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = modGraphMain.ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' nRealLine is written even without a provider, so reloading restores whether the
            ' points were ever placed.
            moSettings.nRealLine = mbRealLine
            GetSettings = moSettings.WriteToBinary()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Loads all settings, then restores the points only when the line is real, a provider is set
    ''' and both dates differ from the OLE Automation zero date. Otherwise the point fields keep
    ''' their previous values, and Initialize converts the dates once a provider arrives.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal Value() As Byte)
        Dim sNativeExceptInfo As String = String.Empty

        Try
            moSettings.LoadFromBinary(Value)

            mbRealLine = moSettings.nRealLine
            If mbRealLine And moDP IsNot Nothing And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = modGraphMain.ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = modGraphMain.ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Empty when nDivideBy is 0. It is also empty when a provider is set, the study is not
    ''' selected, and either X position is at or below 0 or both points coincide. For example, X1 =
    ''' X2 = 5 with Y1 = Y2 = 42 is empty, while the same Xs with different prices are not. VB's And
    ''' and Or evaluate every operand here.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNativeExceptInfo As String = String.Empty

            Try
                IsEmpty = moSettings.nDivideBy = 0 Or (moDP IsNot Nothing And Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2)))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Stores the provider and the picture; without a provider it stops there but keeps the
    ''' picture. A new study takes its defaults from the picture for its subtype, or falls back to
    ''' the palette colour with extended lines, and then adopts the provider's periodicity,
    ''' compression and exchange. A restored study converts its stored dates to TBO positions.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sNativeExceptInfo As String = String.Empty
        Dim abySettings() As Byte
        Dim vSettings As Object

        Try
            moDP = oDP
            moPCD = oPicture
            If moDP Is Nothing Then Exit Sub

            'We need to set and get the initial settings for this draw.
            If Not mbRealLine Then
                ' The picture may return a serialised default for this subtype; SetDefaultSettings
                ' copies only its display fields, never the points or the timeframe.
                If moPCD.GetDefaultSettings(CType(moSettings.nSubType, enuGraphType), vSettings) = True Then
                    abySettings = CType(vSettings, Byte())
                    SetDefaultSettings(abySettings)
                    vSettings = abySettings
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphEights)
                    moSettings.bExtendLines = True
                End If
                ' This captured timeframe is what later conversions use when bShowAcrossTimeframes
                ' is off, and what GetSettings compares against before rewriting dates.
                moSettings.nPeriod = oDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' Zero dates mean the points were never stored, so the study falls back to
                ' unplaced and the next click places it again.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = modGraphMain.ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = modGraphMain.ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Hit-tests with bBoxes False, which skips the endpoint boxes while the diagonal and level
    ''' lines still count. An unplaced line makes DoSelection return Point2, so Delete then returns
    ''' True.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativeExceptInfo As String = String.Empty
        Dim nSelect As enuSelect

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)

            Delete = nSelect <> enuSelect.enuSelectNone
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Paints the diagonal from point 1 to point 2, one horizontal level per kept division, and the
    ''' alert icon. It caches the drawing area for the mouse handlers and draws the selection
    ''' handles first. It returns before drawing any line when the two prices are equal or nDivideBy
    ''' is 0. The picture's draw mode is saved and restored, and DrawScale is left at 0.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNativeExceptInfo As String = String.Empty
        Dim nDrawMode As enuPCDDrawMode
        Dim nOldDrawMode As enuPCDDrawMode
        Dim fX2 As Single
        Dim fLineWidth As Single
        Dim fYTmp As Single
        Dim fDiff As Single
        Dim fYRange As Single
        Dim fXRange As Single
        Dim fLineX As Single
        Dim fLineY As Single
        Dim fLineX2 As Single
        Dim lBackColor As Integer
        Dim nLine As Integer
        Dim fClipBottom As Single
        Dim bDrawAlert As Boolean
        Dim fAlertX As Single
        Dim fAlertY As Single

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If mbSelected Then
                DrawSelection()
            End If

            If mfY1 = mfY2 Or moSettings.nDivideBy = 0 Then Exit Sub

            nDrawMode = moPCD.DrawMode
            moPCD.DrawScale = mlScale
            ' While dragging, the inverting mode makes a second identical draw cancel the first.
            ' MouseMove and MouseUp rely on this to erase the previous position; outside a drag,
            ' shapes are painted with the pen colour.
            nOldDrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNot, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
            moPCD.ForeColor = moSettings.lColor
            moPCD.DrawMode = nOldDrawMode
            moPCD.LineStyle = moSettings.lLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)

            ' Right edge of the area in user X units; extended levels run to it and fixed-width
            ' levels are capped at it.
            fX2 = moPCD.XDevToUser(fOri_X + fWidth, mlScale)

            lBackColor = moSettings.lColor And &HFFFFFF
            lBackColor = (Not lBackColor) And &HFFFFFF

            moPCD.Line(0, mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)

            If System.Math.Abs(mfY2 - mfY1) = 0 Then GoTo CheckAlert

            'Calculate offset for the lines
            fDiff = (mfY2 - mfY1) / moSettings.nDivideBy
            fXRange = mfX2 - mfX1
            fYRange = mfY2 - mfY1

            Dim nYOffset As Short
            ' nYOffset counts down while nLine counts up, so it equals nDivideBy at point 2 and 0
            ' at point 1. IsValidLine, the label choice and nAlertLine all use this index.
            nYOffset = moSettings.nDivideBy

            For nLine = 0 To moSettings.nDivideBy
                fYTmp = mfY2 - nLine * fDiff

                If IsValidLine(mfY2, mfY1, nYOffset) Then
                    'Draw each line
                    fLineX = fXRange * (fYTmp - mfY2) / fYRange
                    fLineX2 = mfX2 + fLineX
                    ' Extended levels end at the right edge. Otherwise they end fWidth units past
                    ' the rightmost point, but never beyond the edge.
                    fLineWidth = CType(IIf(moSettings.bExtendLines, fX2, System.Math.Min(System.Math.Max(mfX1, mfX2) + moSettings.fWidth, fX2)), Single)

                    If moSettings.bPriceLabels Then
                        ' The level at point 1 always shows a price; other levels show a
                        ' percentage under the Percentage scale type. For example, Y1 = 100 and a
                        ' level at 140 gives 40%.
                        If nYOffset = 0 Then
                            DrawLabel(FormatPrice(fYTmp), fLineX2, fYTmp)
                        Else
                            If moSettings.nScaleType = enuScaleType.enuScaleTypePercentage Then
                                DrawLabel(FormatPrice((System.Math.Abs(mfY1 - fYTmp) / mfY1) * 100) & "%", fLineX2, fYTmp)
                            Else
                                DrawLabel(FormatPrice(fYTmp), fLineX2, fYTmp)
                            End If
                        End If
                    End If

                    ' The level whose index equals nAlertLine is drawn in cyan and remembered as
                    ' the anchor for the alert icon.
                    If moSettings.bAlert And nYOffset = moSettings.nAlertLine Then
                        moPCD.Line(0, fLineX2, fYTmp, fLineWidth, fYTmp, 0, RGB(0, 255, 255))
                        bDrawAlert = True
                        fAlertX = fLineX2
                        fAlertY = fYTmp
                    Else
                        moPCD.Line(0, fLineX2, fYTmp, fLineWidth, fYTmp, 0, moSettings.lColor)
                    End If
                End If

                nYOffset -= 1
            Next nLine

CheckAlert:
            ' The icon appears only outside a drag and only when an alert level was actually drawn
            ' in this pass. Its position is taken from that level's start point in device units,
            ' and DrawScale is set to 0 first. Enabled and disabled alerts use different source
            ' rectangles of the same texture.
            If Not mbMouseIn And moSettings.bAlert And bDrawAlert Then
                fClipBottom = Fix(moPCD.XUserToDev(fAlertX, mlScale) - 3! - 16!)
                fLineY = Fix(moPCD.YUserToDev(fAlertY, mlScale) - 7!)

                moPCD.DrawScale = 0
                InitTexture(moPCD, mlAlertTexture)
                If moSettings.bAlertEnabled Then
                    moPCD.Texture(mlAlertTexture, -1, 0.015625!, 0.015625!, 0.515625!, 0.515625!, 0, 0, fClipBottom, fLineY, 16, 16)
                Else
                    moPCD.Texture(mlAlertTexture, -1, 0.515625!, 0.015625!, 1!, 0.515625!, 0, 0, fClipBottom, fLineY, 16, 16)
                End If
            End If

            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' First finishes any drag still in progress through MouseUp, then hit-tests with the endpoint
    ''' boxes. A left click snapshots the points and width for MouseUp, records the dragged part and
    ''' stores the anchor in user units. The result and Selected both report whether anything was
    ''' hit, and setting Selected also redraws the handles.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativeExceptInfo As String = String.Empty
        Dim nSelect As enuSelect

        Try
            ' The area is cached before the null checks, so later redraws always use the latest
            ' values.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, True)

            ' Only the left button starts a drag; other buttons still select through the lines
            ' below.
            If (nButton And enuMouseButtons.enuLeftButton) Then
                'New selection state
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mfWidthOrig = moSettings.fWidth
                mnSelect = nSelect
                mbMouseIn = mnSelect <> enuSelect.enuSelectNone
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                'Set new point positions
                If Not mbRealLine Then
                    mbRealLine = True

                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            MouseDown = nSelect <> enuSelect.enuSelectNone
            Selected = nSelect <> enuSelect.enuSelectNone
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Acts only during a drag. It erases the old shape by drawing it again in the inverting mode,
    ''' converts the mouse position to user units, applies the change to the dragged part and draws
    ''' the new shape. It returns True while dragging.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim fPointX As Single
        Dim fPointY As Single
        Dim sNativeExceptInfo As String = String.Empty
        Dim bIgnoreNothingDate As Boolean

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            If mbMouseIn = False Then Exit Function

            MouseMove = True

            'Reset line state
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' Only endpoint drags request bIgnoreNothingDate, and only when the picture's
            ' PriceMagnet is on; width drags and whole-study drags never do.
            bIgnoreNothingDate = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)
            moPCD.PointDevToUser(fX, fY, fPointX, fPointY, bIgnoreNothingDate, mlScale)
            moPCD.DrawScale = 0

            'Set the new state
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fPointX
                    mfY1 = fPointY
                Case enuSelect.enuSelectPoint2
                    mfX2 = fPointX
                    mfY2 = fPointY
                ' A width handle moves its own point vertically by the mouse's vertical change and
                ' adjusts the width by its horizontal change, with a floor of 1. For example, a
                ' width of 5 with the mouse moving from X 20 to 14 gives -1, which is stored as 1.
                Case enuSelect.enuSelectWidth1
                    mfY1 = mfY1 + (fPointY - mfY)
                    moSettings.fWidth = moSettings.fWidth + (fPointX - mfX)
                    If moSettings.fWidth < 1 Then moSettings.fWidth = 1
                Case enuSelect.enuSelectWidth2
                    mfY2 = mfY2 + (fPointY - mfY)
                    moSettings.fWidth = moSettings.fWidth + (fPointX - mfX)
                    If moSettings.fWidth < 1 Then moSettings.fWidth = 1
                ' A whole-study drag shifts both points by the same delta, which keeps the spacing
                ' and slope.
                Case enuSelect.enuSelectAll
                    mfX1 = mfX1 + (fPointX - mfX)
                    mfY1 = mfY1 + (fPointY - mfY)
                    mfX2 = mfX2 + (fPointX - mfX)
                    mfY2 = mfY2 + (fPointY - mfY)
            End Select

            mfX = fPointX
            mfY = fPointY

            'Draw new state
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Ends a drag. It erases the inverted shape while mbMouseIn is still True, clears the flag,
    ''' rounds both X positions and the width to whole units, and redraws in normal mode. The flag
    ''' must be cleared between the two Draw calls, or the final shape would be painted inverted.
    ''' Math.Round rounds halves to even, so 12.5 becomes 12. Prices are not rounded.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativeExceptInfo As String = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            If mbMouseIn = False Then Exit Function

            'Reset line state
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mbMouseIn = False
            mfX1 = CSng(System.Math.Round(mfX1))
            mfX2 = CSng(System.Math.Round(mfX2))
            moSettings.fWidth = CSng(System.Math.Round(moSettings.fWidth))

            'Draw line state
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' Only a real change from the MouseDown snapshot resets nAlertLine and notifies the
            ' picture. For example, Y1 = 90 and Y2 = 110 with eight divisions put the alert on
            ' index 8; a click without movement changes nothing.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Or mfWidthOrig <> moSettings.fWidth Then
                'Set the alert line to always being the closest to the highest point
                'where 0 is the level at point 1 and nDivideBy the level at point 2.
                moSettings.nAlertLine = CType(IIf(mfY1 >= mfY2, 0, moSettings.nDivideBy), Short)
                moPCD.GraphChange(Me)
            End If

            MouseUp = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Shows the trend-line settings dialog modally, with a localised title chosen by subtype, and
    ''' returns whether the dialog changed anything. The dialog is disposed in Finally whenever it
    ''' was created.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim sNativeExceptInfo As String = String.Empty
        Dim oDlg As frmTrendLineSet

        Try
            oDlg = New frmTrendLineSet()
            oDlg.Initialize(Me, moPCD)
            oDlg.Text = modLocalize.TL(CStr(IIf(moSettings.nSubType = enuGraphType.enuGraphTypeEights, "Eights Study Settings", "Fibonacci Retracement Settings")))
            oDlg.ShowDialog()

            DoSettings = oDlg.SettingsChanged
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        Finally
            If oDlg IsNot Nothing Then oDlg.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Checks the stored anchor dates against a date range and a view rectangle. It returns True
    ''' when either date lies outside the range, when the compression is not positive, or when both
    ''' prices lie outside the vertical range on the study's own timeframe. When both points are
    ''' outside the rectangle but a price is still in range, it moves point 1 to fXLeft, keeps the
    ''' TBO distance to point 2, writes the new dates into moSettings and returns False.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As EldeLin.COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean
        Dim oP1UI As TypePoint
        Dim oP2UI As TypePoint
        Dim sNativeExceptInfo As String = String.Empty
        Dim oBottomLeft As TypePoint
        Dim oTopRight As TypePoint
        Dim dTemp As Date
        Dim bIsPoint1 As Boolean
        Dim bIsPoint2 As Boolean
        Dim oP1 As TypePoint
        Dim oP2 As TypePoint

        Try
            ' Swapped so that the range test works whichever order the caller passes the dates in.
            If dMinX > dMaxX Then
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If
            ' The corners are normalised, so left and right, and top and bottom, may arrive in
            ' either order.
            oBottomLeft.dX = CDbl(Math.Min(fXLeft, fXRight))
            oBottomLeft.dY = CDbl(Math.Min(fYTop, fYBottom))
            oTopRight.dX = CDbl(Math.Max(fXLeft, fXRight))
            oTopRight.dY = CDbl(Math.Max(fYTop, fYBottom))

            With moSettings
                'Draw is already expecting events are just dates so no timeframe conversion required
                If .dX1 < dMinX Or .dX1 > dMaxX Or _
                    .dX2 < dMinX Or .dX2 > dMaxX Then
                    IsOutdated = True
                    Exit Function
                End If
                If .nCompression <= 0 Then
                    IsOutdated = True
                    Exit Function
                End If

                'Create Point one and two to use
                If .bShowAcrossTimeframes Then
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    oP2.dY = .fY2
                Else
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    oP2.dY = .fY2
                End If

                'Figure out where points ended up
                bIsPoint1 = PointInRect(oP1, oBottomLeft, oTopRight, True)
                bIsPoint2 = PointInRect(oP2, oBottomLeft, oTopRight, True)

                'If either point is in bounds then no need to change
                If bIsPoint1 Or bIsPoint2 Then
                    IsOutdated = False
                    Exit Function
                End If

                If (.fY1 < oBottomLeft.dY Or .fY1 > oTopRight.dY) And (.fY2 < oBottomLeft.dY Or .fY2 > oTopRight.dY) Then
                    ' With both prices out of view, a study seen on another timeframe is kept as
                    ' it is, while on its own timeframe it is reported as outdated.
                    If (moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression) Then
                        IsOutdated = False
                        Exit Function
                    Else
                        IsOutdated = True
                        Exit Function
                    End If
                End If

            End With

            'Shift point to be lined up with left edge
            oP1UI.dX = fXLeft
            ' For example, fXLeft = 200 with point 1 at 150 and point 2 at 170 gives 200 and 220.
            ' CInt then rounds to whole TBO positions before the conversion back to dates.
            oP2UI.dX = fXLeft + (oP2.dX - oP1.dX)

            With moSettings
                'Set dates to altered dates
                If .bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(oP1UI.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oP2UI.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(oP1UI.dX), .nPeriod, .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oP2UI.dX), .nPeriod, .nCompression)
                End If
            End With

            IsOutdated = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptInfo, False)
        End Try
    End Function
#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Copies the listed display fields, including nDivideBy and bShowAcrossTimeframes, from a
    ''' serialised default into moSettings. Points, timeframe, subtype, alerts and tag are left
    ''' untouched.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oSettings As CDrawSettingsEights

        oSettings = New CDrawSettingsEights()
        oSettings.LoadFromBinary(abySettings)

        With moSettings
            .bExtendLines = oSettings.bExtendLines
            .bPriceLabels = oSettings.bPriceLabels
            .fWidth = oSettings.fWidth
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
            .nDivideBy = oSettings.nDivideBy
            .nScaleType = oSettings.nScaleType
            .bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
        End With
    End Sub
    ''' <summary>
    ''' Draws boxes reaching 3 device units each way around both points, in the highlight colour of
    ''' the background. When levels are not extended, it also draws boxes around the width handles
    ''' at the point-1 and point-2 levels. Draw mode, line style and line width are saved and
    ''' restored, and DrawScale is left at 0 because the boxes are in device units.
    ''' </summary>
    Private Sub DrawSelection()
        Dim fXTmp As Single
        Dim fYTmp As Single
        Dim fX3 As Single
        Dim fY3 As Single
        Dim fX4 As Single
        Dim fNewColor As Integer
        Dim nOldDrawMode As enuPCDDrawMode
        Dim nOldLineStyle As Short
        Dim nOldLineWidth As Short

        fXTmp = moPCD.XUserToDev(mfX1, mlScale)
        fYTmp = moPCD.YUserToDev(mfY1, mlScale)
        fX3 = moPCD.XUserToDev(mfX2, mlScale)
        fY3 = moPCD.YUserToDev(mfY2, mlScale)
        If Not moSettings.bExtendLines Then
            fX4 = moPCD.XUserToDev(System.Math.Max(mfX1, mfX2) + moSettings.fWidth, mlScale)
        End If

        nOldDrawMode = moPCD.DrawMode
        nOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNot, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor

        moPCD.DrawScale = 0
        fNewColor = HighLightColor(moPCD.BackColor)

        moPCD.Line(enuLineFlags.B, fXTmp - 3, fYTmp - 3, fXTmp + 3, fYTmp + 3, 0, fNewColor)
        moPCD.Line(enuLineFlags.B, fX3 - 3, fY3 - 3, fX3 + 3, fY3 + 3, 0, fNewColor)
        If Not moSettings.bExtendLines Then
            moPCD.Line(enuLineFlags.B, fX4 - 3, fYTmp - 3, fX4 + 3, fYTmp + 3, 0, fNewColor)
            moPCD.Line(enuLineFlags.B, fX4 - 3, fY3 - 3, fX4 + 3, fY3 + 3, 0, fNewColor)
        End If

        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nOldDrawMode
    End Sub
    ''' <summary>
    ''' Hit test in device units. An unplaced line returns Point2, so the first drag pulls point 2.
    ''' Otherwise it checks, in order, the endpoint boxes (only when bBoxes is True), the diagonal
    ''' within 4 units, and then each kept level. For a level it first checks the width handle at
    ''' the end of the first and last level when lines are not extended, then the level line itself.
    ''' Nothing is tested when both points share a price.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fX3 As Single
        Dim fY3 As Single
        Dim fX4 As Single
        Dim fY4 As Single
        Dim fYTemp As Single
        Dim fCalc As Double
        Dim fYRange As Double
        Dim fXRange As Double
        Dim fLineStart As Single
        Dim fLineEnd As Single
        Dim fOffset As Single
        Dim fWidthOffset As Single
        Dim nLabel As Short

        Try

            DoSelection = enuSelect.enuSelectNone

            'Make sure the line is big enough
            If Not mbRealLine Then
                DoSelection = enuSelect.enuSelectPoint2
                Exit Function
            End If

            ' nLabel records how far the test got; the catch logs it together with the
            ' intermediate values and then rethrows.
            nLabel = 1
            fX3 = moPCD.XUserToDev(mfX1, mlScale)
            fY3 = moPCD.YUserToDev(mfY1, mlScale)
            fX4 = moPCD.XUserToDev(mfX2, mlScale)
            fY4 = moPCD.YUserToDev(mfY2, mlScale)

            nLabel = 2
            If moSettings.bPriceLabels Then
                ' The room for labels is measured on mfY1 formatted with two decimals, and that
                ' width is used for every level.
                fOffset = moPCD.TextWidth(Format(mfY1, "0.00"))
            End If

            nLabel = 3
            Dim fRight As Single = fOri_X + fWidth
            ' The width is converted as the difference of two converted X values, so it stays a
            ' distance rather than a position.
            fWidthOffset = moPCD.XUserToDev(moSettings.fWidth, mlScale) - moPCD.XUserToDev(0, mlScale)

            'Make sure we are selected
            nLabel = 4
            If bBoxes And System.Math.Abs(x - fX3) <= 3 And System.Math.Abs(y - fY3) <= 3 Then
                DoSelection = enuSelect.enuSelectPoint1
            ElseIf bBoxes And System.Math.Abs(x - fX4) <= 3 And System.Math.Abs(y - fY4) <= 3 Then
                DoSelection = enuSelect.enuSelectPoint2
            ElseIf Not (System.Math.Abs(mfY2 - mfY1) = 0) And Not (System.Math.Abs(fY4 - fY3) = 0) Then
                'Calculate offset for the lines
                nLabel = 5
                If PointOnSegment(x, y, fX3, fY3, fX4, fY4, 4) Then
                    DoSelection = enuSelect.enuSelectAll
                Else
                    'Now check all the div 8 lines
                    nLabel = 6
                    Dim fDiff As Single = (fY4 - fY3) / moSettings.nDivideBy
                    fXRange = fX4 - fX3
                    fYRange = fY4 - fY3
                    Dim nLine As Short = moSettings.nDivideBy
                    nLabel = 7
                    ' Walks from point 2 to point 1 in device units. The step sign follows fDiff,
                    ' so the loop works whether point 2 lies above or below point 1, and nLine
                    ' counts down in step just like nYOffset in Draw.
                    For fYTemp = fY4 To fY3 Step -fDiff
                        If IsValidLine(fY4, fY3, nLine) Then
                            nLabel = 8
                            fCalc = fXRange * (fYTemp - fY4) / fYRange

                            nLabel = 81
                            fLineStart = CType(fX4 + fCalc, Single)
                            nLabel = 82
                            fLineEnd = CType(IIf(moSettings.bExtendLines, fRight, Math.Min(System.Math.Max(fX3, fX4) + fWidthOffset, fRight)), Single)

                            nLabel = 9
                            'Check the width indicator
                            If Not moSettings.bExtendLines And (fYTemp = fY3 Or fYTemp = fY4) Then
                                If System.Math.Abs(x - fLineEnd) <= 3 And System.Math.Abs(y - fYTemp) <= 3 Then
                                    DoSelection = CType(IIf(fYTemp = fY3, enuSelect.enuSelectWidth1, enuSelect.enuSelectWidth2), enuSelect)
                                    GoTo Found_line
                                End If
                            End If

                            'Check the rest of the line
                            nLabel = 10
                            If moSettings.bPriceLabels Then
                                fLineStart = fLineStart - fOffset - 3
                            End If
                            nLabel = 11
                            If PointOnSegment(x, y, fLineStart, fYTemp, fLineEnd, fYTemp, 4) Then
                                DoSelection = enuSelect.enuSelectAll
                                GoTo Found_line
                            End If
                        End If
                        nLine -= 1
                    Next

                End If
            End If

Found_line:
        Catch ex As Exception
            Log("Label: " & nLabel & "    NumLines: " & moSettings.nDivideBy & "; " & mlScale & "; " & fYRange & "; " & fXRange & "; " & fCalc & "; " & mfX1 & "; " & mfX2 & fX3 & "; " & fX4 & "; " & fYTemp & "; " & mfY1 & "; " & mfY2 & "; " & fY3 & "; " & fY4 & "; " & fLineStart & "; " & fLineEnd & "; " & fWidthOffset)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Filters levels by index, where 0 is point 1 and nDivideBy is point 2. Eights keep every
    ''' level, Fibonacci keeps 0, 3, 4, 5 and 8, and any other subtype keeps none.
    ''' </summary>
    Private Function IsValidLine(ByVal fHigh As Single, ByVal fLow As Single, ByVal nLine As Short) As Boolean
        Select Case moSettings.nSubType
            Case enuGraphType.enuGraphTypeEights
                IsValidLine = True
            Case enuGraphType.enuGraphTypeFibonacciRetracement
                IsValidLine = nLine = 0 Or nLine = 3 Or nLine = 4 Or nLine = 5 Or nLine = 8
        End Select
    End Function
    ''' <summary>
    ''' Writes a label right- and bottom-aligned at a point 2 device units to the left of the level
    ''' start and 2 units off vertically. The offsets are converted to user units first, so the gap
    ''' looks the same at any scale. The vertical offset is negative when X1 &lt; X2. DrawScale is
    ''' set to 0 for the text call and then restored.
    ''' </summary>
    Private Sub DrawLabel(ByVal sLabel As String, ByVal fX As Single, ByVal fY As Single)
        Dim lScale As Integer
        Dim fXOffset As Single
        Dim fYOffset As Single

        fXOffset = System.Math.Abs(moPCD.XDevToUser(2, mlScale) - moPCD.XDevToUser(0, mlScale))
        fYOffset = System.Math.Abs(moPCD.YDevToUser(2, mlScale) - moPCD.YDevToUser(0, mlScale))

        fYOffset = System.Math.Abs(fYOffset) * CType(IIf(mfX1 < mfX2, -1, 1), Single)

        lScale = moPCD.DrawScale
        moPCD.DrawScale = 0
        moPCD.Text(sLabel, moPCD.XUserToDev(fX - fXOffset, mlScale), moPCD.YUserToDev(fY + fYOffset, mlScale), 0, 0, moPCD.Palette(enuPCDPalette.enuPalGraphText), Nothing, enuTextFormat.enuTextFormatRight Or enuTextFormat.enuTextFormatBottom)
        moPCD.DrawScale = lScale
    End Sub

    ''' <summary>
    ''' Picks the decimals from the lower of the two point prices: below 3 gives four decimals,
    ''' below 10 gives three, otherwise two. For example, points at 2.5 and 4 format 1.23456 as
    ''' 1.2346. Percentage labels use the same rule, so their decimals also follow the prices.
    ''' </summary>
    Private Function FormatPrice(ByVal fPrice As Single) As String
        Dim sTemp As String
        Dim fMinDisp As Single

        fMinDisp = Math.Min(mfY1, mfY2)
        If fMinDisp < 3 Then
            sTemp = "0.0000"
        ElseIf fMinDisp < 10 Then
            sTemp = "0.000"
        Else
            sTemp = "0.00"
        End If

        FormatPrice = Format(fPrice, sTemp)
    End Function
#End Region

    ''' <summary>
    ''' Creates the settings object that almost every member reads, so it exists before any other
    ''' call.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsEights
        ' -1: the alert texture is not loaded yet (InitTexture).
        mlAlertTexture = -1
    End Sub

End Class
