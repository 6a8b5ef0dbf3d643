' Draws and edits a sloped price line on a chart, with a draggable mid handle and two optional
' pairs of cushion lines offset above and below it by a fulcrum cushion and a trading cushion.
' Positions are held as TBO x values and prices. They become dates only when copied into
' moSettings for persistence (GetSettings, SetSettings, Initialize), and that conversion needs
' moDP. MouseDown hit-tests through DoSelection, snapshots the current geometry and places the
' line on the first left click. MouseMove then erases the XOR image with Draw, changes the part
' being dragged, and draws it again. MouseUp rounds the x values and calls moPCD.GraphChange when
' the geometry or a cushion differs from the snapshot. Cushion prices come from
' GetPriceFromOffset, and dragged cushion sizes come from its inverse CalculateOffset; both are
' anchored at the bar found for mdDateActivated.
Option Strict On

Imports OSUtility.modGraphUtils
Imports EldeLin.modDataStructures
Imports EldeLin.modConstants
Imports EldeLin
Imports EldeLin.IObjectiveSignal
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the class to COM under the given class and interface identifiers, so COM clients reach
''' the same members as .NET callers.
''' </summary>
<ComClass("078D5353-1C34-4534-819F-27C9856AFD51", "AC2D1506-92E4-48EB-93CF-84102086A2FF")>
Public Class CDrawFulcrum
    Inherits CGraphBase

    ''' <summary>
    ''' Identifies the part of the drawing a point hits. DoSelection returns it, MouseDown stores it
    ''' in mnSelect, and MouseMove switches on it to decide what a drag changes. None means the
    ''' point missed, and All means the whole line is being moved.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectTradingAbove = 1
        enuSelectTradingBelow = 2
        enuSelectFulcrumAbove = 3
        enuSelectFulcrumBelow = 4
        enuSelectPoint1 = 5
        enuSelectPoint2 = 6
        enuSelectPointMid = 7
        enuSelectAll = 8
    End Enum

    ''' <summary>
    ''' Smallest TBO gap kept between the mid point and either end when the end is moved through
    ''' enuDateExpiredTBO. For example, with X1 = 10 and a new X2 = 15, a mid at 14 is pulled back
    ''' to 15 - 2 = 13.
    ''' </summary>
    Private Const MID_BUFFER As Integer = 2
    ''' <summary>
    ''' ATR period count that GetPriceFromOffset uses in place of mnATRPeriods whenever that value
    ''' is zero or negative.
    ''' </summary>
    Private Const DEFAULT_ATR As Short = 14
    ''' <summary>
    ''' Picture surface given to Initialize. All drawing, coordinate conversion, default settings
    ''' and GraphChange notification go through it, and most public methods return early while it is
    ''' Nothing.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Stays False until the first left-button MouseDown places the line, or until stored settings
    ''' with two nonzero dates are loaded. While it is False, DoSelection reports a mid-point hit
    ''' for any point so that the first click captures the drawing.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True from a MouseDown that hits the drawing until MouseUp. It switches Draw and
    ''' DrawSelection to the XOR pen, and MouseMove and MouseUp do nothing while it is False.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Part chosen by the MouseDown that started the current drag; MouseUp resets it to None.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' Cushion sizes copied at MouseDown; MouseUp compares them with the current values to decide
    ''' whether to report a change.
    ''' </summary>
    Private mfTradingCushionOrig As Single
    Private mfFulcrumCushionOrig As Single
    ''' <summary>
    ''' End points of the main line. X values are TBO positions and Y values are prices. The mid
    ''' point mfXMid/mfYMid is kept on the segment between them by the edit code.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    Private mfXMid As Single
    Private mfYMid As Single
    ''' <summary>
    ''' Geometry copied at MouseDown, before any drag changes it; MouseUp compares the end-point
    ''' copies with the final values.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfXMidOrig As Single
    Private mfYMidOrig As Single
    ''' <summary>
    ''' Mouse position in user units at the previous MouseDown or MouseMove; the enuSelectAll drag
    ''' moves the line by the difference from it.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    ''' <summary>
    ''' Plot origin and size from the last Draw or MouseDown call. MouseMove and MouseUp receive no
    ''' usable geometry of their own for redrawing, so they pass these values back to Draw.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single
    ''' <summary>
    ''' While True, Draw always shows the handles, DrawFulcrumLine keeps the given colours even
    ''' after expiry, and DoSettings returns without opening the dialog.
    ''' </summary>
    Private mbEditingTradeParams As Boolean
    ''' <summary>
    ''' Inverse of the enuShowOnChart property. When True, Draw and all three mouse handlers return
    ''' at once.
    ''' </summary>
    Private mbGraphDisabled As Boolean
    'session/load properties 
    Private moSettings As CDrawSettingsFulcrum
    ''' <summary>
    ''' Cushion sizes, measured in the unit given by the matching mn...CushionUnit field (ATR,
    ''' percent, points or virtual level). GetPriceFromOffset turns each size into a price above and
    ''' below the line.
    ''' </summary>
    Private mfTradingCushion As Single
    Private mfFulcrumCushion As Single
    Private mnTradingCushionUnit As IOrder.enuOffsetUnit
    Private mnFulcrumCushionUnit As IOrder.enuOffsetUnit
    ''' <summary>
    ''' When False, the matching cushion lines and handles are neither drawn nor hit-tested. The
    ''' cushion size is still used as a limit when dragging the other cushion.
    ''' </summary>
    Private mbTradingCushionActive As Boolean
    Private mbFulcrumCushionActive As Boolean
    ''' <summary>
    ''' ATR period count passed to every offset calculation; zero or less falls back to DEFAULT_ATR.
    ''' </summary>
    Private mnATRPeriods As Integer
    ''' <summary>
    ''' The bar found for this date anchors all cushion calculations, and ATR and percent units read
    ''' the bar before it. When the date is not in the data, the last bar from GetLastBarInfo is
    ''' used instead.
    ''' </summary>
    Private mdDateActivated As Date
    Private mdDateExpired As Date
    ''' <summary>
    ''' When True and trade parameters are not being edited, every line is drawn gray. It also lets
    ''' a whole-line drag shift the end point in time.
    ''' </summary>
    Private mbExpired As Boolean
    Private mnTradeCondition As IFulcrum.enuFulcrumTradeCondition


#Region "Inherited Properties"
    ' S: returns the friendly name of this graph item
    '<ReturnValue>: String - the friendly name of this graph item
    Public Overrides ReadOnly Property Name() As String
        Get
            ' Built as a fixed prefix plus the symbol of moDP when present; without data it is
            ' only the prefix.
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sName As String = "CDrawFulcrum: "
                If Not (moDP Is Nothing) Then
                    sName += moDP.Symbol
                End If
                Name = sName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' S: gets a property on this graph
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        ' Maps a property id to a field or a settings value. Ids that match no case return 0, so a
        ' caller cannot tell an unknown id from a real zero.
        Dim sNativeInfo As String = String.Empty

        Try
            Select Case nPropId
                Case GRAPH_PROP.enuTradingCushionWidth
                    GetProperties = moSettings.nTradingCushionWidth
                Case GRAPH_PROP.enuTradingCushionColor
                    GetProperties = moSettings.nTradingCushionColor
                Case GRAPH_PROP.enuTradingCushionStyle
                    GetProperties = moSettings.nTradingCushionStyle
                Case GRAPH_PROP.enuFulcrumCushionWidth
                    GetProperties = moSettings.nFulcrumCushionWidth
                Case GRAPH_PROP.enuFulcrumCushionColor
                    GetProperties = moSettings.nFulcrumCushionColor
                Case GRAPH_PROP.enuFulcrumCushionStyle
                    GetProperties = moSettings.nFulcrumCushionStyle
                Case GRAPH_PROP.enuFulcrumWidth
                    GetProperties = moSettings.nFulcrumWidth
                Case GRAPH_PROP.enuFulcrumColor
                    GetProperties = moSettings.nFulcrumColor
                Case GRAPH_PROP.enuFulcrumStyle
                    GetProperties = moSettings.nFulcrumStyle
                ' The three date properties turn the stored TBO values into dates through moDP.
                ' Without data they report the current time instead of a position.
                Case GRAPH_PROP.enuDateStart
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX1)
                    Else
                        GetProperties = Now
                    End If
                Case GRAPH_PROP.enuDateEnd
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX2)
                    Else
                        GetProperties = Now
                    End If
                Case GRAPH_PROP.enuDateMid
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfXMid)
                    Else
                        GetProperties = Now
                    End If
                Case GRAPH_PROP.enuPriceStart
                    GetProperties = mfY1
                Case GRAPH_PROP.enuPriceEnd
                    GetProperties = mfY2
                Case GRAPH_PROP.enuPriceMid
                    GetProperties = mfYMid
                Case GRAPH_PROP.enuTag
                    GetProperties = moSettings.lTag
                Case GRAPH_PROP.enuTradingCushionActive
                    GetProperties = mbTradingCushionActive
                Case GRAPH_PROP.enuFulcrumCushionActive
                    GetProperties = mbFulcrumCushionActive
                Case GRAPH_PROP.enuTradingCushion
                    GetProperties = mfTradingCushion
                Case GRAPH_PROP.enuFulcrumCushion
                    GetProperties = mfFulcrumCushion
                Case GRAPH_PROP.enuTradingCushionUnit
                    GetProperties = mnTradingCushionUnit
                Case GRAPH_PROP.enuFulcrumCushionUnit
                    GetProperties = mnFulcrumCushionUnit
                Case GRAPH_PROP.enuATRPeriods
                    GetProperties = mnATRPeriods
                Case GRAPH_PROP.enuDateActivated
                    GetProperties = mdDateActivated
                Case GRAPH_PROP.enuDateExpired
                    GetProperties = mdDateExpired
                Case GRAPH_PROP.enuExpired
                    GetProperties = mbExpired
                Case GRAPH_PROP.enuEditing
                    GetProperties = mbEditingTradeParams
                Case GRAPH_PROP.enuTradeCondition
                    GetProperties = mnTradeCondition
                ' Unlike enuDateEnd, this returns the raw TBO value of the end point with no date
                ' conversion.
                Case GRAPH_PROP.enuDateExpiredTBO
                    GetProperties = mfX2

                    'drawing properties of this graph that are stored in CDrawSettings must be accessed thru the settings object            
                Case GRAPH_PROP.enuType
                    GetProperties = moSettings.GraphType()
                Case GRAPH_PROP.enuChartZone
                    GetProperties = moSettings.nChartZone
                Case GRAPH_PROP.enuPeriod
                    GetProperties = moSettings.nPeriod
                Case GRAPH_PROP.enuCompression
                    GetProperties = moSettings.nCompression
                Case GRAPH_PROP.enuTPExchange
                    GetProperties = moSettings.sTPExchange
                ' Log scale is not supported by this drawing, so it always reports False; setting
                ' it is ignored.
                Case GRAPH_PROP.enuLogScale
                    GetProperties = False
                Case GRAPH_PROP.enuShowOnChart
                    GetProperties = Not mbGraphDisabled
                Case Else
                    GetProperties = 0
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' S: sets a property on this graph
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        ' Holds the new end TBO for enuDateExpiredTBO, because mfX2 must keep its old value until
        ' Y2 has been recomputed.
        Dim fTemp As Single
        Dim sNativeInfo As String = String.Empty

        Try
            'date and price values are set thru the "pass on" accessors, 
            'but when passed back to the user they must be returned from the settings object (which are always in date value).
            Select Case nPropID
                Case GRAPH_PROP.enuTradingCushionWidth
                    moSettings.nTradingCushionWidth = CShort(Value)
                Case GRAPH_PROP.enuTradingCushionColor
                    moSettings.nTradingCushionColor = CInt(Value)
                Case GRAPH_PROP.enuTradingCushionStyle
                    moSettings.nTradingCushionStyle = CType(Value, enuLineStyle)
                Case GRAPH_PROP.enuFulcrumCushionWidth
                    moSettings.nFulcrumCushionWidth = CShort(Value)
                Case GRAPH_PROP.enuFulcrumCushionColor
                    moSettings.nFulcrumCushionColor = CInt(Value)
                Case GRAPH_PROP.enuFulcrumCushionStyle
                    moSettings.nFulcrumCushionStyle = CType(Value, enuLineStyle)
                Case GRAPH_PROP.enuFulcrumWidth
                    moSettings.nFulcrumWidth = CShort(Value)
                Case GRAPH_PROP.enuFulcrumColor
                    moSettings.nFulcrumColor = CInt(Value)
                Case GRAPH_PROP.enuFulcrumStyle
                    moSettings.nFulcrumStyle = CType(Value, enuLineStyle)
                ' Date properties are ignored while moDP is Nothing, because the TBO conversion
                ' needs the data object.
                Case GRAPH_PROP.enuDateStart
                    If Not (moDP Is Nothing) Then
                        mfX1 = ConvertDateToTBO(CDate(Value))
                    End If
                Case GRAPH_PROP.enuDateEnd
                    If Not (moDP Is Nothing) Then
                        mfX2 = ConvertDateToTBO(CDate(Value))
                    End If
                Case GRAPH_PROP.enuDateMid
                    If Not (moDP Is Nothing) Then
                        mfXMid = ConvertDateToTBO(CDate(Value))
                    End If
                Case GRAPH_PROP.enuPriceStart
                    mfY1 = CSng(Value)
                Case GRAPH_PROP.enuPriceEnd
                    mfY2 = CSng(Value)
                Case GRAPH_PROP.enuPriceMid
                    mfYMid = CSng(Value)
                Case GRAPH_PROP.enuTag
                    moSettings.lTag = CInt(Value)
                Case GRAPH_PROP.enuTradingCushionActive
                    mbTradingCushionActive = CBool(Value)
                Case GRAPH_PROP.enuFulcrumCushionActive
                    mbFulcrumCushionActive = CBool(Value)
                Case GRAPH_PROP.enuTradingCushion
                    mfTradingCushion = CSng(Value)
                Case GRAPH_PROP.enuFulcrumCushion
                    mfFulcrumCushion = CSng(Value)
                Case GRAPH_PROP.enuTradingCushionUnit
                    mnTradingCushionUnit = CType(Value, IOrder.enuOffsetUnit)
                Case GRAPH_PROP.enuFulcrumCushionUnit
                    mnFulcrumCushionUnit = CType(Value, IOrder.enuOffsetUnit)
                Case GRAPH_PROP.enuATRPeriods
                    mnATRPeriods = CInt(Value)
                Case GRAPH_PROP.enuDateActivated
                    mdDateActivated = CDate(Value)
                Case GRAPH_PROP.enuDateExpired
                    mdDateExpired = CDate(Value)
                Case GRAPH_PROP.enuExpired
                    mbExpired = CBool(Value)
                Case GRAPH_PROP.enuEditing
                    mbEditingTradeParams = CBool(Value)
                Case GRAPH_PROP.enuTradeCondition
                    mnTradeCondition = CType(Value, IFulcrum.enuFulcrumTradeCondition)
                ' Moves the end point along the current slope to a new TBO. Y2 is computed from
                ' the old X2 before X2 is replaced. For example, with (0, 10) to (10, 20) and a
                ' new X2 of 20, Y2 becomes 30.
                Case GRAPH_PROP.enuDateExpiredTBO
                    fTemp = CSng(Value)
                    mfY2 = CalculateY(mfX1, mfX2, fTemp, mfY1, mfY2)
                    mfX2 = fTemp
                    ' Keeps the mid point at least MID_BUFFER inside either end and moves its
                    ' price back onto the line. With X1 = 0 and a new X2 = 20, a mid at 19 becomes
                    ' 18; a mid at 1 would become 2.
                    If (mfX2 - MID_BUFFER) < mfXMid Then
                        mfXMid = mfX2 - MID_BUFFER
                        mfYMid = CalculateY(mfX1, mfX2, mfXMid, mfY1, mfY2)
                    ElseIf (mfX1 + MID_BUFFER) > mfXMid Then
                        mfXMid = mfX1 + MID_BUFFER
                        mfYMid = CalculateY(mfX1, mfX2, mfXMid, mfY1, mfY2)
                    End If

                    'drawing properties of this graph that are stored in CDrawSettings must be set thru the settings object
                Case GRAPH_PROP.enuChartZone
                    moSettings.nChartZone = CByte(Value)
                Case GRAPH_PROP.enuPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)
                Case GRAPH_PROP.enuCompression
                    moSettings.nCompression = CShort(Value)
                Case GRAPH_PROP.enuTPExchange
                    moSettings.sTPExchange = CStr(Value)
                Case GRAPH_PROP.enuShowOnChart
                    mbGraphDisabled = Not CBool(Value)
                Case GRAPH_PROP.enuType
                    'do nothing
                Case GRAPH_PROP.enuLogScale
                    'do nothing
            End Select
            'if any settings changed, redraw this graph
            If Not (moPCD Is Nothing) Then
                moPCD.GraphChange(Me)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' S: gets a viewbar tag on this graph
    '<ReturnValue>: Object - the tag to be returned
    Public Overrides Function GetTag() As Object
        Dim sNativeInfo As String = String.Empty

        Try
            ' Only the settings tag is returned; without a matching settings value the tag
            ' defaults to what the settings object holds.
            GetTag = moSettings.lTag
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' S: sets a viewbar tag on this graph
    '<Value>: Object - the tag to be set on this graph
    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sNativeInfo As String = String.Empty

        Try
            ' CInt must succeed for the value; a value it cannot convert raises an exception that
            ' is handled by the filter below.
            moSettings.lTag = CInt(Value)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' S: returns the type of graph
    '<ReturnValue>: enuGraphType - the type of graph of this drawing, an enumerated value or user-defined value (>1024)
    Public Overrides ReadOnly Property [Type]() As enuGraphType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The type comes from the settings object, so it matches the type used to look up
                ' default settings in Initialize.
                [Type] = moSettings.GraphType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter reports mbSelected, which the setter stores. The setter redraws the handles only
    ''' when the stored value changes.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Selected = mbSelected
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' True only when the value actually changes, so repeated assignments, as MouseDown
            ' makes on every click, do not draw the handles again.
            Dim bNewValue As Boolean

            bNewValue = (mbSelected <> Value)
            mbSelected = Value

            If bNewValue Then
                DrawSelection()
            End If
        End Set
    End Property

    ' S: returns the graph's properties in binary form
    '<ReturnValue>: byte() - the properties of this graph in byte format
    Public Overrides Function GetSettings() As Byte()
        ' Produces the byte form that SetSettings and Initialize read back.
        Dim sNativeInfo As String = String.Empty

        Try
            'use graphs settings object to convert properties to binary
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            'before converting, assign the current x1, y1, x2, y2 to the settings object
            If Not (moDP Is Nothing) Then
                moSettings.dX1 = ConvertTBOToDate(mfX1)
                moSettings.dX2 = ConvertTBOToDate(mfX2)
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
                moSettings.dDateMid = ConvertTBOToDate(mfXMid)
                moSettings.fPriceMid = mfYMid
            End If

            ' CByte(True) gives 255 and CByte(False) gives 0. SetSettings reads the byte back with
            ' CBool, where any nonzero byte counts as True.
            moSettings.nRealLine = CByte(mbRealLine)

            Return moSettings.WriteToBinary()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' S: sets this graph's properties
    '<Value>: byte() - the properties of this graph in binary format
    Public Overrides Sub SetSettings(ByVal Value As Byte())
        Dim sNativeInfo As String = String.Empty

        Try
            'set graphs settings object with the current parameters of this graph
            moSettings.LoadFromBinary(Value)

            ' Rebuilds the real-line flag from the loaded bytes before the positions are restored.
            mbRealLine = CBool(moSettings.nRealLine)
            'set the current x1, y1, x2, y2 from the settings object
            If mbRealLine And Not (moDP Is Nothing) And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1)
                mfX2 = ConvertDateToTBO(moSettings.dX2)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
                mfXMid = ConvertDateToTBO(moSettings.dDateMid)
                mfYMid = moSettings.fPriceMid
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region


#Region "Inherited Methods + Implemented Properties/Methods"
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' True only when data is present, the drawing is not selected, and an end lies at
                ' or before TBO 0 or both ends coincide. For example, (5, 100) to (5, 100) counts
                ' as empty. Without moDP the result is always False.
                IsEmpty = Not (moDP Is Nothing) And Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Stores the picture and data objects; both are needed by every later drawing and conversion.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sNativeInfo As String = String.Empty
        Dim vDefaultSettings As Object = Nothing

        Try
            moDP = oDP
            moPCD = oPicture

            ' Without data the drawing keeps its constructor defaults, and most other methods
            ' return early because moDP is Nothing.
            If moDP Is Nothing Then Exit Sub

            'default settings are always a trading line
            If Not mbRealLine Then
                'set default properties from picture object
                If moPCD.GetDefaultSettings(moSettings.GraphType, vDefaultSettings) Then
                    SetDefaultSettings(CType(vDefaultSettings, Byte()))
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                ' Copies the data's periodicity, compression and exchange so that later date and
                ' TBO conversions use the chart the line is drawn on.
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

                moSettings.bEnabled = True

                'actual data as entered by the user
            Else
                ' A placed line turns its stored dates back into TBO positions. A zero date on
                ' either end demotes it to not placed, so the next click draws it afresh.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1)
                    mfX2 = ConvertDateToTBO(moSettings.dX2)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                    mfXMid = ConvertDateToTBO(moSettings.dDateMid)
                    mfYMid = moSettings.fPriceMid
                Else
                    mbRealLine = False
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only hit-tests; the caller decides what to remove. Passing False skips the handle tests, so
    ''' only a hit on the main line or an active cushion line counts. A line not yet placed always
    ''' reports a hit.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, _
            ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim nSelected As enuSelect
        Dim sNativeInfo As String = String.Empty

        Try
            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function
            nSelected = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (nSelected <> enuSelect.enuSelectNone)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Saves the plot geometry for the mouse handlers, draws the handles when selected or editing,
    ''' then draws the main line and any active cushion lines.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, _
            ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Dim nDrawMode As EldeLin.enuPCDDrawMode
        Dim fX1USScaled As Single
        Dim fY1USScaled As Single
        Dim fX2USScaled As Single
        Dim fY2USScaled As Single
        Dim fY2minATRUSScaled As Single
        Dim fY2plusATRUSScaled As Single
        Dim fY2minPTSUSScaled As Single
        Dim fY2plusPTSUSScaled As Single
        Dim nFirstBarAfterTrade As Integer
        Dim dEndDate As Date
        Dim nLastRec As Integer
        Dim d As Double

        Try
            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Sub

            If mbGraphDisabled Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If mbSelected Or mbEditingTradeParams Then
                DrawSelection()
            End If

            ' A zero-length line has nothing to draw, though its handles may already have been
            ' drawn above.
            If mfX1 = mfX2 And mfY1 = mfY2 Then Exit Sub

            'get last date
            GetLastBarInfo(moDP, nLastRec, dEndDate, d)

            'save the current drawing mode
            nDrawMode = moPCD.DrawMode
            'set the drawing color depending on mouse overs
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), EldeLin.enuPCDDrawMode)
            moPCD.DrawScale = mlScale

            'use the settings for line style and width
            moPCD.LineStyle = CType(moSettings.lLineStyle, enuLineStyle)
            moPCD.LineWidth = CType(moSettings.lLineWidth, Short)

            'bars are only valid from the date activated; will return -1 if not listed
            nFirstBarAfterTrade = moDP.FindRecordByDate(mdDateActivated)
            ' FindRecordByDate gives a negative result when the date is not found, and that falls
            ' back to the last bar.
            If nFirstBarAfterTrade < 0 Then nFirstBarAfterTrade = nLastRec

            ' These four variables hold prices, not x values. The first two are Y1 and Y2 raised
            ' by the fulcrum cushion, and the next two are Y1 and Y2 lowered by it. In points, a
            ' cushion of 2 with Y1 = 100 gives 102 and 98.
            fX1USScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY1, False))
            fX2USScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY2, False))
            fY1USScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY1, False))
            fY2USScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY2, False))

            ' The same offsets built from the trading cushion: the first two raise Y1 and Y2 and
            ' the last two lower them.
            fY2minATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY1, False))
            fY2plusATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY2, False))
            fY2minPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY1, False))
            fY2plusPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY2, False))

            ' The main line uses the fulcrum style and ends at mfX2, because the end TBO is passed
            ' as the cut-off point.
            DrawFulcrumLine(mfX1, mfY1, mfX2, mfY2, mfX2, moSettings.nFulcrumStyle, moSettings.nFulcrumColor, moSettings.nFulcrumWidth)

            If mbFulcrumCushionActive Then
                Call DrawFulcrumLine(mfX1, fX1USScaled, mfX2, fX2USScaled, mfX2, moSettings.nFulcrumCushionStyle, moSettings.nFulcrumCushionColor, moSettings.nFulcrumCushionWidth)
                Call DrawFulcrumLine(mfX1, fY1USScaled, mfX2, fY2USScaled, mfX2, moSettings.nFulcrumCushionStyle, moSettings.nFulcrumCushionColor, moSettings.nFulcrumCushionWidth)
            End If
            If mbTradingCushionActive Then
                Call DrawFulcrumLine(mfX1, fY2minATRUSScaled, mfX2, fY2plusATRUSScaled, mfX2, moSettings.nTradingCushionStyle, moSettings.nTradingCushionColor, moSettings.nTradingCushionWidth)
                Call DrawFulcrumLine(mfX1, fY2minPTSUSScaled, mfX2, fY2plusPTSUSScaled, mfX2, moSettings.nTradingCushionStyle, moSettings.nTradingCushionColor, moSettings.nTradingCushionWidth)
            End If

            ' Restores the caller's draw mode so that later drawing on the picture is not left in
            ' XOR mode.
            moPCD.DrawMode = nDrawMode
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim nSelected As enuSelect
        Dim nBarNum As Integer
        Dim dDate As Date
        Dim dClose As Double
        Dim sNativeInfo As String = String.Empty

        Try
            If mbGraphDisabled Then Exit Function

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            'if graph is already in edit mode or user has activated another graph, then finish that drawing
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            'get context of click on this graph 
            nSelected = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            'if not left button, skip editing
            If (nButton And enuMouseButtons.enuLeftButton) = 0 Then GoTo NonClick

            'begin editing graph by getting original extents of graph, chart, and X/Y
            mfX1Orig = mfX1
            mfX2Orig = mfX2
            mfY1Orig = mfY1
            mfY2Orig = mfY2
            mfXMidOrig = mfXMid
            mfYMidOrig = mfYMid

            mfTradingCushionOrig = mfTradingCushion
            mfFulcrumCushionOrig = mfFulcrumCushion

            mnSelect = nSelected
            ' A drag starts only when the press hit some part of the drawing.
            mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)

            'get x, y 
            mfX = moPCD.XDevToUser(fX, mlScale)
            mfY = moPCD.YDevToUser(fY, mlScale)

            'only if not real line (which is case when loading design)
            If Not mbRealLine Then
                GetLastBarInfo(moDP, nBarNum, dDate, dClose)
                mbRealLine = True
                mfX1 = mfX
                mfX2 = moDP.TBO(nBarNum)
                mfY1 = mfY
                mfY2 = mfY
                mfXMid = mfX
                mfYMid = mfY
            End If

NonClick:
            'return whether this mouse click selects this graph    
            MouseDown = (nSelected <> enuSelect.enuSelectNone)
            Selected = (nSelected <> enuSelect.enuSelectNone)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function MouseMove(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim fNewX As Single
        Dim fNewY As Single
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fYMid As Single
        Dim bSnap As Boolean
        Dim fMidPrice As Single
        Dim nFirstBarAfterTrade As Integer
        Dim nLastRec As Integer
        Dim dEndDate As Date
        Dim d As Double
        Dim sNativeInfo As String = String.Empty

        Try
            ' A hidden drawing ignores mouse movement; the False result lets other handlers
            ' process it.
            If mbGraphDisabled Then Exit Function

            'if mouse move out of edit mode, exit function
            If Not mbMouseIn Or (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            'we're handling this mouse move
            MouseMove = True

            'redraw before moving
            Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            'get last date
            GetLastBarInfo(moDP, nLastRec, dEndDate, d)

            'convert the current mouse (dev) position to a user position
            moPCD.PointDevToUser(fX, fY, fNewX, fNewY, False, mlScale)

            'convert the start, end points to device points and calculate precise mid point
            moPCD.PointUserToDev(mfX1, mfY1, fX1, fY1, bSnap, mlScale)
            moPCD.PointUserToDev(mfX2, mfY2, fX2, fY2, bSnap, mlScale)
            fYMid = CalculateY(fX1, fX2, fX, fY1, fY2)

            'bars are only valid from the date activated; will return -1 if not listed
            nFirstBarAfterTrade = moDP.FindRecordByDate(mdDateActivated)
            If nFirstBarAfterTrade < 0 Then nFirstBarAfterTrade = nLastRec

            'convert the mid point back to a price
            moPCD.PointDevToUser(0, fYMid, 0, fMidPrice, bSnap, mlScale)

            'set the info based on what this mouse movement is dragging
            Select Case mnSelect
                ' The upper trading cushion is accepted only above the upper fulcrum cushion line,
                ' or above the main line when the fulcrum cushion is off, so trading stays outside
                ' fulcrum. Example in points: with a line price of 100 and a fulcrum cushion of 2,
                ' a mouse at 105 sets the trading cushion to 5, and a mouse at 101 is ignored.
                Case enuSelect.enuSelectTradingAbove
                    Dim dUpper As Single
                    dUpper = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, fMidPrice, False))
                    If fNewY - dUpper > 0 OrElse Not mbFulcrumCushionActive AndAlso fNewY - fMidPrice > 0 Then
                        mfTradingCushion = CSng(System.Math.Abs(CalculateOffset(moDP, nFirstBarAfterTrade, IOrder.enuOffsetDirection.enuAbovePriorFill, _
                                mnTradingCushionUnit, mnATRPeriods, fMidPrice, fNewY, moDP.TickSize, False)))
                    End If
                ' Mirror of the upper case: the mouse must be below the lower fulcrum cushion
                ' line, or below the main line when the fulcrum cushion is off. The distance is
                ' taken as an absolute value in the trading unit.
                Case enuSelect.enuSelectTradingBelow
                    Dim dLower As Single
                    dLower = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, fMidPrice, False))
                    If dLower - fNewY > 0 OrElse Not mbFulcrumCushionActive AndAlso fMidPrice - fNewY > 0 Then
                        mfTradingCushion = CSng(System.Math.Abs(CalculateOffset(moDP, nFirstBarAfterTrade, IOrder.enuOffsetDirection.enuBelowPriorFill, _
                                mnTradingCushionUnit, mnATRPeriods, fMidPrice, fNewY, moDP.TickSize, False)))
                    End If
                ' The upper fulcrum cushion must stay above the main line and below the upper
                ' trading line when trading is active. With a line price of 100 and a trading
                ' cushion of 5, a mouse at 103 sets it to 3, and a mouse at 106 is ignored.
                Case enuSelect.enuSelectFulcrumAbove
                    Dim dTrade As Single
                    dTrade = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, fMidPrice, False))
                    If fNewY - fMidPrice > 0 And (dTrade - fNewY > 0 OrElse Not mbTradingCushionActive AndAlso fNewY - fMidPrice > 0) Then
                        mfFulcrumCushion = CSng(System.Math.Abs(CalculateOffset(moDP, nFirstBarAfterTrade, IOrder.enuOffsetDirection.enuAbovePriorFill, _
                                mnFulcrumCushionUnit, mnATRPeriods, fMidPrice, fNewY, moDP.TickSize, False)))
                    End If
                ' Mirror of the upper case: the mouse must be below the main line and above the
                ' lower trading line when trading is active.
                Case enuSelect.enuSelectFulcrumBelow
                    Dim dTrade As Single
                    dTrade = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, fMidPrice, False))
                    If fMidPrice - fNewY > 0 And (fNewY - dTrade > 0 OrElse Not mbTradingCushionActive AndAlso fMidPrice - fNewY > 0) Then
                        mfFulcrumCushion = CSng(System.Math.Abs(CalculateOffset(moDP, nFirstBarAfterTrade, IOrder.enuOffsetDirection.enuBelowPriorFill, _
                                mnFulcrumCushionUnit, mnATRPeriods, fMidPrice, fNewY, moDP.TickSize, False)))
                    End If
                ' The start point moves freely as long as it stays left of the mid point. The mid
                ' point keeps its TBO, and its price is moved back onto the new line.
                Case enuSelect.enuSelectPoint1
                    'the first point stays before the mid point
                    If fNewX < mfXMid Then
                        mfX1 = fNewX
                        mfY1 = fNewY
                        mfYMid = CalculateY(mfX1, mfX2, mfXMid, mfY1, mfY2)
                    End If
                ' The end point must stay right of the mid point and at least one TBO past the
                ' anchor bar. The mid price is moved back onto the new line.
                Case enuSelect.enuSelectPoint2
                    'the end point stays after the mid point and the first bar after activation
                    If fNewX > mfXMid And fNewX >= moDP.TBO(nFirstBarAfterTrade) + 1 Then
                        mfX2 = fNewX
                        mfY2 = fNewY
                        mfYMid = CalculateY(mfX1, mfX2, mfXMid, mfY1, mfY2)
                    End If
                ' The mid point can move only strictly between the ends. The start stays fixed and
                ' Y2 is extended through the new mid point. For example, (0, 100) to x = 10 with
                ' the mid moved to (5, 110) gives Y2 = 120.
                Case enuSelect.enuSelectPointMid
                    'moving mid point moves both points equally
                    If fNewX > mfX1 And fNewX < mfX2 Then
                        mfXMid = fNewX
                        mfYMid = fNewY
                        mfY2 = CalculateY(mfX1, mfXMid, mfX2, mfY1, mfYMid)
                    End If
                ' Moves the line by the mouse's change since the last event, but only while the
                ' new start stays more than one TBO before the last bar.
                Case enuSelect.enuSelectAll
                    'keep the first point before the last bar
                    If mfX1 + (fNewX - mfX) < moDP.TBO(nLastRec) - 1 Then
                        mfX1 = mfX1 + (fNewX - mfX)
                        mfY1 = mfY1 + (fNewY - mfY)

                        ' The end price always follows the drag. The end TBO moves only for an
                        ' expired line; otherwise it stays pinned in time and the drag changes the
                        ' slope.
                        mfY2 = mfY2 + (fNewY - mfY)
                        'move the last point in time only if expired
                        If mbExpired Then mfX2 = mfX2 + (fNewX - mfX)

                        'enforce the mid point
                        If mfXMid + (fNewX - mfX) < mfX2 Then
                            mfXMid = mfXMid + (fNewX - mfX)
                            mfYMid = CalculateY(mfX1, mfX2, mfXMid, mfY1, mfY2)
                        End If
                    End If
            End Select

            ' Becomes the reference for the next event's difference.
            mfX = fNewX
            mfY = fNewY

            'redraw and return success
            Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            If mbGraphDisabled Then Exit Function

            'nothing to do if not already clicked on this graph
            If Not mbMouseIn Or (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            'redraw to get rid of this drawing
            Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            'save this graph's properties
            mbMouseIn = False
            ' Snaps both ends to whole TBO positions. Math.Round rounds halves to even, so 41.6
            ' becomes 42 and 42.5 becomes 42.
            mfX1 = CSng(System.Math.Round(mfX1))
            mfX2 = CSng(System.Math.Round(mfX2))

            'redraw to finish this drawing
            Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Ends the drag; the next MouseMove returns at once because mbMouseIn is False.
            mnSelect = enuSelect.enuSelectNone

            ' The change is reported only when an end point or a cushion differs from the
            ' MouseDown snapshot. A mid-point drag is covered because it changes Y2.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Or _
                    mfFulcrumCushionOrig <> mfFulcrumCushion Or mfTradingCushionOrig <> mfTradingCushion Then moPCD.GraphChange(Me)

            MouseUp = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim frmSetGraph As frmFulcrumLineSet
        Dim sNativeInfo As String = String.Empty

        Try
            'if editing trade params, do not allow user to access property sheet
            If mbEditingTradeParams Then GoTo EditingTradeParams

            'settings are allowed by user only if not editing trade params
            frmSetGraph = New frmFulcrumLineSet

            'initialize the settings dialog and get settings
            Call frmSetGraph.Initialize(Me, moPCD)
            ' Runs modally, so the settings are final when ShowDialog returns.
            frmSetGraph.ShowDialog()

            'SettingsChanged is set by the settings dialog
            DoSettings = frmSetGraph.SettingsChanged
            frmSetGraph.Dispose()

EditingTradeParams:
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' S: This function is used by the PICS Creator utility. It returns whether or not
    ' this graph needs to be updated before being displayed.
    '<ReturnValue>: Boolean - whether or not this graph is outdated
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim vPtNew1 As TypePoint
        Dim vPtNew2 As TypePoint
        Dim sNativeInfo As String = String.Empty

        Try
            Dim bP1Inside As Boolean
            Dim bP2Inside As Boolean
            Dim vPt1 As TypePoint
            Dim vPt2 As TypePoint
            Dim vPtTmp1 As TypePoint
            Dim vPtTmp2 As TypePoint
            Dim dTempDate As Date

            ' The date range is put in order so the range tests below work whichever bound was
            ' passed first.
            If dMinX > dMaxX Then
                dTempDate = dMinX
                dMinX = dMaxX
                dMaxX = dTempDate
            End If

            'get rect in TBO x and y
            With vPtTmp1
                .dX = System.Math.Min(fX1, fX2)
                .dY = System.Math.Min(fY1, fY2)
            End With

            With vPtTmp2
                .dX = System.Math.Max(fX1, fX2)
                .dY = System.Math.Max(fY1, fY2)
            End With

            With moSettings
                'if not within this range, an update is needed
                If .dX1 < dMinX Or .dX1 > dMaxX Or .dX2 < dMinX Or .dX2 > dMaxX Then
                    Return True
                End If

                'if the graph has no compression then an update is needed
                If .nCompression <= 0 Then
                    Return True
                End If

                'get the current settings points in TBO
                vPt1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                vPt1.dY = .fY1

                vPt2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                vPt2.dY = .fY2

                'test one line endpoint inside rect
                bP1Inside = PointInRect(vPt1, vPtTmp1, vPtTmp2, True)
                bP2Inside = PointInRect(vPt2, vPtTmp1, vPtTmp2, True)

                If bP1Inside Or bP2Inside Then
                    'one of our points is inside, no need to update
                    Return False
                End If

                ' For the regression-channel type, a line with neither end inside the rectangle is
                ' outdated without any intersection test.
                If moSettings.GraphType = enuGraphType.enuGraphTypeRegressionChannel Then

                    'neither point is inside, an update is needed
                    If Not (bP1Inside Or bP2Inside) Then
                        Return True
                    End If
                End If

            End With

            'we've got a spanning line, test for intersect
            If Not IntersectLineRect(vPt1, vPt2, vPtTmp1, vPtTmp2, vPtNew1, vPtNew2) Then Return True

            'still here, update the original X and Y
            With moSettings
                .dX1 = oDP.ConvertTBOToDate(CInt(vPtNew1.dX), .nPeriod, .nCompression)
                .fY1 = CSng(vPtNew1.dY)
                .dX2 = oDP.ConvertTBOToDate(CInt(vPtNew2.dX), .nPeriod, .nCompression)
                .fY2 = CSng(vPtNew2.dY)
            End With

            'return false to indicate dont update
            IsOutdated = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region


#Region "Routines"


    'S: this routine transfers the default line widths, styles and colors to this graph item
    '<abySettings>: byte() - the byte array containing the default settings
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        ' A temporary settings object used only to parse the default bytes.
        Dim settingSource As CDrawSettingsFulcrum

        'create a settings object for the default item and use it to get needed settings
        settingSource = New CDrawSettingsFulcrum
        settingSource.LoadFromBinary(abySettings)

        'assign settings
        With moSettings
            .nTradingCushionWidth = settingSource.nTradingCushionWidth
            .nTradingCushionStyle = settingSource.nTradingCushionStyle
            .nTradingCushionColor = settingSource.nTradingCushionColor

            .nFulcrumCushionWidth = settingSource.nFulcrumCushionWidth
            .nFulcrumCushionStyle = settingSource.nFulcrumCushionStyle
            .nFulcrumCushionColor = settingSource.nFulcrumCushionColor

            .nFulcrumWidth = settingSource.nFulcrumWidth
            .nFulcrumStyle = settingSource.nFulcrumStyle
            .nFulcrumColor = settingSource.nFulcrumColor

        End With

    End Sub

    ''' <summary>
    ''' Draws the 7-by-7-pixel handle boxes, ±3 device units around each point, which match the ±3
    ''' hit tolerance in DoSelection. Boxes are drawn at start, mid and end, and at both ends of
    ''' each active cushion.
    ''' </summary>
    Private Sub DrawSelection()
        Dim fXStart As Single
        Dim fYStart As Single
        Dim fXMid As Single
        Dim fYMid As Single
        Dim fXEnd As Single
        Dim fYEnd As Single
        Dim nOldDrawMode As EldeLin.enuPCDDrawMode
        Dim nOldLineStyle As enuLineStyle
        Dim nOldLineWidth As Short
        Dim nFirstBarAfterTrade As Integer
        Dim dDate As Date
        Dim dClose As Double
        Dim nLastRec As Integer

        Dim fY2minATRUSScaled As Single
        Dim fY2plusATRUSScaled As Single
        Dim fY2minPTSUSScaled As Single
        Dim fY2plusPTSUSScaled As Single

        Dim fY1minATRUSScaled As Single
        Dim fY1plusATRUSScaled As Single
        Dim fY1minPTSUSScaled As Single
        Dim fY1plusPTSUSScaled As Single

        'get last date
        GetLastBarInfo(moDP, nLastRec, dDate, dClose)

        'bars are only valid from the date activated; will return -1 if not listed
        nFirstBarAfterTrade = moDP.FindRecordByDate(mdDateActivated)
        If nFirstBarAfterTrade < 0 Then nFirstBarAfterTrade = nLastRec

        ' The same cushion prices as in Draw, computed for both ends and then converted to device
        ' y values.
        fY1minATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY1, False))
        fY1plusATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY1, False))
        fY1minPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY1, False))
        fY1plusPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY1, False))

        fY2minATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY2, False))
        fY2plusATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY2, False))
        fY2minPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY2, False))
        fY2plusPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY2, False))

        'convert to device coordinates
        fXStart = moPCD.XUserToDev(mfX1, mlScale)
        fYStart = moPCD.YUserToDev(mfY1, mlScale)
        fY1minATRUSScaled = moPCD.YUserToDev(fY1minATRUSScaled, mlScale)
        fY1plusATRUSScaled = moPCD.YUserToDev(fY1plusATRUSScaled, mlScale)
        fY1minPTSUSScaled = moPCD.YUserToDev(fY1minPTSUSScaled, mlScale)
        fY1plusPTSUSScaled = moPCD.YUserToDev(fY1plusPTSUSScaled, mlScale)

        fY2minATRUSScaled = moPCD.YUserToDev(fY2minATRUSScaled, mlScale)
        fY2plusATRUSScaled = moPCD.YUserToDev(fY2plusATRUSScaled, mlScale)
        fY2minPTSUSScaled = moPCD.YUserToDev(fY2minPTSUSScaled, mlScale)
        fY2plusPTSUSScaled = moPCD.YUserToDev(fY2plusPTSUSScaled, mlScale)

        fXMid = moPCD.XUserToDev(mfXMid, mlScale)
        fYMid = moPCD.YUserToDev(mfYMid, mlScale)
        fXEnd = moPCD.XUserToDev(mfX2, mlScale)
        fYEnd = moPCD.YUserToDev(mfY2, mlScale)

        'set drawing modes
        nOldDrawMode = moPCD.DrawMode
        nOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth

        'set the drawing color depending on mouse overs
        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), EldeLin.enuPCDDrawMode)
        moPCD.LineStyle = CType(0, enuLineStyle)
        moPCD.LineWidth = 1
        moPCD.DrawScale = 0

        If mbFulcrumCushionActive Then
            'draw START point
            moPCD.Line(CShort(enuLineFlags.B), (fXStart - 3), (fY1minATRUSScaled - 3), (fXStart + 3), (fY1minATRUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
            moPCD.Line(CShort(enuLineFlags.B), (fXStart - 3), (fY1plusATRUSScaled - 3), (fXStart + 3), (fY1plusATRUSScaled + 3), 0, HighLightColor(moPCD.BackColor))

            'draw END point
            fY2minATRUSScaled = CalculateY(fXStart, fXEnd, fXEnd, fY1minATRUSScaled, fY2minATRUSScaled)
            fY2plusATRUSScaled = CalculateY(fXStart, fXEnd, fXEnd, fY1plusATRUSScaled, fY2plusATRUSScaled)
            moPCD.Line(CShort(enuLineFlags.B), (fXEnd - 3), (fY2minATRUSScaled - 3), (fXEnd + 3), (fY2minATRUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
            moPCD.Line(CShort(enuLineFlags.B), (fXEnd - 3), (fY2plusATRUSScaled - 3), (fXEnd + 3), (fY2plusATRUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
        End If


        If mbTradingCushionActive Then
            'draw START point
            moPCD.Line(CShort(enuLineFlags.B), (fXStart - 3), (fY1minPTSUSScaled - 3), (fXStart + 3), (fY1minPTSUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
            moPCD.Line(CShort(enuLineFlags.B), (fXStart - 3), (fY1plusPTSUSScaled - 3), (fXStart + 3), (fY1plusPTSUSScaled + 3), 0, HighLightColor(moPCD.BackColor))

            'draw END point
            fY2minPTSUSScaled = CalculateY(fXStart, fXEnd, fXEnd, fY1minPTSUSScaled, fY2minPTSUSScaled)
            fY2plusPTSUSScaled = CalculateY(fXStart, fXEnd, fXEnd, fY1plusPTSUSScaled, fY2plusPTSUSScaled)
            moPCD.Line(CShort(enuLineFlags.B), (fXEnd - 3), (fY2minPTSUSScaled - 3), (fXEnd + 3), (fY2minPTSUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
            moPCD.Line(CShort(enuLineFlags.B), (fXEnd - 3), (fY2plusPTSUSScaled - 3), (fXEnd + 3), (fY2plusPTSUSScaled + 3), 0, HighLightColor(moPCD.BackColor))
        End If

        'draw START point
        moPCD.Line(CShort(enuLineFlags.B), (fXStart - 3), (fYStart - 3), (fXStart + 3), (fYStart + 3), 0, HighLightColor(moPCD.BackColor))
        'draw MID point
        moPCD.Line(CShort(enuLineFlags.B), (fXMid - 3), (fYMid - 3), (fXMid + 3), (fYMid + 3), 0, HighLightColor(moPCD.BackColor))
        'draw END point
        moPCD.Line(CShort(enuLineFlags.B), (fXEnd - 3), (fYEnd - 3), (fXEnd + 3), (fYEnd + 3), 0, HighLightColor(moPCD.BackColor))

        ' Restores the caller's style, width and draw mode.
        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nOldDrawMode
    End Sub

    ''' <summary>
    ''' Returns the part of the drawing under the device point (x, y). With bBoxes False, only hits
    ''' on lines count.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, _
            Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fStartX As Single
        Dim fStartY As Single
        Dim fMidX As Single
        Dim fMidY As Single
        Dim fEndX As Single
        Dim fEndY As Single
        Dim dDate As Date
        Dim dClose As Double
        Dim nFirstBarAfterTrade As Integer
        Dim fRectX1 As Single
        Dim fRectX2 As Single
        Dim fRectY1 As Single
        Dim fRectY2 As Single
        Dim nLastRec As Integer

        Dim fY2minATRUSScaled As Single
        Dim fY2plusATRUSScaled As Single
        Dim fY2minPTSUSScaled As Single
        Dim fY2plusPTSUSScaled As Single

        Dim fY1minATRUSScaled As Single
        Dim fY1plusATRUSScaled As Single
        Dim fY1minPTSUSScaled As Single
        Dim fY1plusPTSUSScaled As Single

        DoSelection = enuSelect.enuSelectNone

        ' A line not yet placed reports a mid-point hit anywhere, so MouseDown starts a drag and
        ' places the line.
        If Not mbRealLine Then
            'set this line in editing move, in case it is auto drawing and the
            'user wants to capture it.
            DoSelection = enuSelect.enuSelectPointMid
            Exit Function
        End If

        'get last date
        GetLastBarInfo(moDP, nLastRec, dDate, dClose)

        'bars are only valid from the date activated; will return -1 if not listed
        nFirstBarAfterTrade = moDP.FindRecordByDate(mdDateActivated)
        If nFirstBarAfterTrade < 0 Then nFirstBarAfterTrade = nLastRec

        ' Computes the same cushion prices as DrawSelection, so the hit areas match what is drawn.
        fY1minATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY1, False))
        fY1plusATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY1, False))
        fY1minPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY1, False))
        fY1plusPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY1, False))

        fY2minATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnFulcrumCushionUnit, mfY2, False))
        fY2plusATRUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfFulcrumCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnFulcrumCushionUnit, mfY2, False))
        fY2minPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuAbovePriorFill, mnTradingCushionUnit, mfY2, False))
        fY2plusPTSUSScaled = CSng(GetPriceFromOffset(moDP, nFirstBarAfterTrade, mnATRPeriods, mfTradingCushion, IOrder.enuOffsetDirection.enuBelowPriorFill, mnTradingCushionUnit, mfY2, False))

        'convert to device coordinates
        fStartX = moPCD.XUserToDev(mfX1, mlScale)
        fStartY = moPCD.YUserToDev(mfY1, mlScale)
        fY1minATRUSScaled = moPCD.YUserToDev(fY1minATRUSScaled, mlScale)
        fY1plusATRUSScaled = moPCD.YUserToDev(fY1plusATRUSScaled, mlScale)
        fY1minPTSUSScaled = moPCD.YUserToDev(fY1minPTSUSScaled, mlScale)
        fY1plusPTSUSScaled = moPCD.YUserToDev(fY1plusPTSUSScaled, mlScale)

        fMidX = moPCD.XUserToDev(mfXMid, mlScale)
        fMidY = moPCD.YUserToDev(mfYMid, mlScale)
        fEndX = moPCD.XUserToDev(mfX2, mlScale)
        fEndY = moPCD.YUserToDev(mfY2, mlScale)

        fY2minATRUSScaled = moPCD.YUserToDev(fY2minATRUSScaled, mlScale)
        fY2plusATRUSScaled = moPCD.YUserToDev(fY2plusATRUSScaled, mlScale)
        fY2minPTSUSScaled = moPCD.YUserToDev(fY2minPTSUSScaled, mlScale)
        fY2plusPTSUSScaled = moPCD.YUserToDev(fY2plusPTSUSScaled, mlScale)

        ' The coarse hit region runs from 3 px behind the start to the plot edge on the side where
        ' the end lies. For example, with the start at 100 px, the end at 300 px, origin 0 and
        ' width 500, x may be 97 to 500. In y, the region reaches from the trading cushion line at
        ' the start to the plot edge on the side where the end lies.
        fRectX1 = CSng(IIf(fEndX > fStartX, fStartX - 3, fOri_X))
        fRectX2 = CSng(IIf(fEndX > fStartX, fOri_X + fWidth, fStartX + 3))
        fRectY1 = CSng(IIf(fEndY > fStartY, fY1minPTSUSScaled - 3, fOri_Y))
        fRectY2 = CSng(IIf(fEndY > fStartY, fOri_Y + fHeight, fY1plusPTSUSScaled + 3))

        'CHECK if this point is within the region of this drawing
        If x >= System.Math.Min(fRectX1, fRectX2) And _
                x <= System.Math.Max(fRectX1, fRectX2) And _
                y >= System.Math.Min(fRectY1, fRectY2) And _
                y <= System.Math.Max(fRectY1, fRectY2) Then
            'test for each box and a center click on the line
            If bBoxes Then
                'test mid box
                If System.Math.Abs(x - fMidX) <= 3 And System.Math.Abs(y - fMidY) <= 3 Then
                    DoSelection = enuSelect.enuSelectPointMid
                    GoTo BoxExit
                    'test start box
                ElseIf System.Math.Abs(x - fStartX) <= 3 And System.Math.Abs(y - fStartY) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint1
                    GoTo BoxExit
                    'test end box
                ElseIf System.Math.Abs(x - fEndX) <= 3 And System.Math.Abs(y - fEndY) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint2
                    GoTo BoxExit
                Else

                    If mbFulcrumCushionActive Then
                        'test fulcrum cushion boxes above the line
                        If (System.Math.Abs(x - fStartX) <= 3 Or System.Math.Abs(x - fEndX) <= 3) And _
                                (System.Math.Abs(y - fY1minATRUSScaled) <= 3 Or System.Math.Abs(y - fY2minATRUSScaled) <= 3) Then
                            DoSelection = enuSelect.enuSelectFulcrumAbove
                            GoTo BoxExit
                            'test fulcrum cushion boxes below the line
                        ElseIf (System.Math.Abs(x - fStartX) <= 3 Or System.Math.Abs(x - fEndX) <= 3) And _
                                (System.Math.Abs(y - fY1plusATRUSScaled) <= 3 Or System.Math.Abs(y - fY2plusATRUSScaled) <= 3) Then
                            DoSelection = enuSelect.enuSelectFulcrumBelow
                            GoTo BoxExit
                        End If
                    End If

                    If mbTradingCushionActive Then
                        'test trading cushion boxes above the line
                        If (System.Math.Abs(x - fStartX) <= 3 Or System.Math.Abs(x - fEndX) <= 3) And _
                                (System.Math.Abs(y - fY1minPTSUSScaled) <= 3 Or System.Math.Abs(y - fY2minPTSUSScaled) <= 3) Then
                            DoSelection = enuSelect.enuSelectTradingAbove
                            GoTo BoxExit
                            'test trading cushion boxes below the line
                        ElseIf (System.Math.Abs(x - fStartX) <= 3 Or System.Math.Abs(x - fEndX) <= 3) And _
                                (System.Math.Abs(y - fY1plusPTSUSScaled) <= 3 Or System.Math.Abs(y - fY2plusPTSUSScaled) <= 3) Then
                            DoSelection = enuSelect.enuSelectTradingBelow
                            GoTo BoxExit
                        End If
                    End If
                End If
            End If

            'test entire line
            If PointOnLine(x, y, fStartX, fStartY, fEndX, fEndY, 2) Then
                DoSelection = enuSelect.enuSelectAll
            Else
                If mbFulcrumCushionActive Then
                    'test the fulcrum cushion line above
                    If PointOnLine(x, y, fStartX, fY1minATRUSScaled, fEndX, fY2minATRUSScaled, 2) Then
                        DoSelection = enuSelect.enuSelectFulcrumAbove
                        GoTo BoxExit
                        'test the fulcrum cushion line below
                    ElseIf PointOnLine(x, y, fStartX, fY1plusATRUSScaled, fEndX, fY2plusATRUSScaled, 2) Then
                        DoSelection = enuSelect.enuSelectFulcrumBelow
                        GoTo BoxExit
                    End If
                End If
                If mbTradingCushionActive Then
                    'test the trading cushion line above
                    If PointOnLine(x, y, fStartX, fY1minPTSUSScaled, fEndX, fY2minPTSUSScaled, 2) Then
                        DoSelection = enuSelect.enuSelectTradingAbove
                        'test the trading cushion line below
                    ElseIf PointOnLine(x, y, fStartX, fY1plusPTSUSScaled, fEndX, fY2plusPTSUSScaled, 2) Then
                        DoSelection = enuSelect.enuSelectTradingBelow
                    Else
                    End If
                Else
                End If
            End If
        End If
BoxExit:
    End Function

    ''' <summary>
    ''' Draws a segment from (fX1, fY1) to the TBO fExpiredTBO, extending the line defined by the
    ''' two points to that x. The y is found in device space and converted back to a price. Callers
    ''' pass fX2, so the segment ends at the second point.
    ''' </summary>
    Private Sub DrawFulcrumLine(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fExpiredTBO As Single, ByVal nStyle As enuLineStyle, ByVal nColor As Integer, ByVal nWidth As Short)
        Dim fX1Dev As Single
        Dim fX2Dev As Single
        Dim fY1Dev As Single
        Dim fY2Dev As Single
        Dim fY2UserNew As Single
        Dim fY2DevNew As Single
        Dim X As Single
        Dim nOldStyle As enuLineStyle
        Dim nOldWidth As Short

        ' An expired line is drawn gray outside trade-parameter editing, whatever colour the
        ' caller passed.
        If mbExpired And Not mbEditingTradeParams Then nColor = CGDIPlus.ReverseColor(System.Drawing.Color.Gray.ToArgb)
        moPCD.PointUserToDev(fX1, fY1, fX1Dev, fY1Dev, False, mlScale)
        moPCD.PointUserToDev(fX2, fY2, fX2Dev, fY2Dev, False, mlScale)
        ' Only the x of the cut-off TBO is needed; the y arguments are placeholders.
        moPCD.PointUserToDev(fExpiredTBO, 0, X, 0, False, mlScale)
        fY2DevNew = CalculateY(fX1Dev, fX2Dev, X, fY1Dev, fY2Dev)
        moPCD.PointDevToUser(0, fY2DevNew, 0, fY2UserNew, False, mlScale)

        'draw the line
        nOldStyle = moPCD.LineStyle
        nOldWidth = moPCD.LineWidth
        moPCD.LineStyle = nStyle
        moPCD.LineWidth = nWidth
        ' Drawn in user coordinates with the computed end price, then the caller's style and width
        ' are restored.
        moPCD.Line(CShort(0), fX1, fY1, fExpiredTBO, fY2UserNew, 0, nColor)
        moPCD.LineStyle = nOldStyle
        moPCD.LineWidth = nOldWidth
    End Sub

    Private Function ConvertDateToTBO(ByVal dDate As Date) As Single
        Dim nCompression As Short

        ' The periodicity always comes from the settings. The compression comes from the settings
        ' unless it is zero, in which case the data's own compression is used.
        nCompression = CShort(IIf(moSettings.nCompression <> 0, moSettings.nCompression, moDP.Compression))

        ConvertDateToTBO = moDP.ConvertDateToTBO(dDate, moSettings.nPeriod, nCompression)
    End Function

    Private Function ConvertTBOToDate(ByVal fTBO As Single) As Date
        Dim nCompression As Short

        nCompression = CShort(IIf(moSettings.nCompression <> 0, moSettings.nCompression, moDP.Compression))

        ' CInt rounds the TBO to a whole bar with halves to even, so 12.5 maps to bar 12 and 13.5
        ' to bar 14.
        ConvertTBOToDate = moDP.ConvertTBOToDate(CInt(fTBO), moSettings.nPeriod, nCompression)
    End Function

    ''' <summary>
    ''' Finds the bar treated as current for the global mode. Real and simulation modes use the
    ''' final record; lab and game modes use the record for the global market date. With no data or
    ''' no records, the outputs keep the values they came in with.
    ''' </summary>
    Private Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)

        If Not oDP Is Nothing Then
            If oDP.NumRec > 0 Then
                If goGlobals.Mode = enuMode.REAL_MODE Or goGlobals.Mode = enuMode.SIMULATION_MODE Then
                    nEndRec = oDP.NumRec - 1
                    dEndDate = oDP.Date(nEndRec)
                    dLastClose = oDP.Close(nEndRec)
                ElseIf goGlobals.Mode = enuMode.LAB_MODE Then
                    Dim dLabDate As Date = goGlobals.LabMarketDate
                    nEndRec = oDP.FindRecordByDate(dLabDate)

                    ' When the market date is not found, nEndRec keeps the negative result and the
                    ' date and close stay unchanged.
                    If nEndRec >= 0 Then
                        dEndDate = oDP.Date(nEndRec)
                        dLastClose = oDP.Close(nEndRec)
                    End If

                ElseIf goGlobals.Mode = enuMode.GAME_MODE Then
                    Dim dGameDate As Date = goGlobals.GameMarketDate
                    nEndRec = oDP.FindRecordByDate(dGameDate)

                    If nEndRec >= 0 Then
                        dEndDate = oDP.Date(nEndRec)
                        dLastClose = oDP.Close(nEndRec)
                    End If
                Else
                    ' Any other mode stops only in debug builds; in release builds the outputs are
                    ' left as passed in.
                    Debug.Assert(False)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the y at fX3 on the line through (fX1, fY1) and (fX2, fY2). For example, (0, 10) and
    ''' (10, 20) at 5 give 15. When fX1 equals fX2 the slope stays 0, so fY1 is returned for any
    ''' fX3.
    ''' </summary>
    Private Function CalculateY(ByVal fX1 As Single, ByVal fX2 As Single, ByVal fX3 As Single, ByVal fY1 As Single, ByVal fY2 As Single) As Single
        Dim fSlope As Single
        Dim fYInc As Single

        If fX2 - fX1 <> 0 Then fSlope = (fY2 - fY1) / (fX2 - fX1)
        fYInc = fY1 - fSlope * fX1
        CalculateY = fSlope * fX3 + fYInc
    End Function

    ''' <summary>
    ''' Converts an offset in the given unit into a price, measured from the basis chosen by the
    ''' direction. This class always passes a prior-fill direction, so the basis is dEntry, the line
    ''' price, and rounding is off.
    ''' </summary>
    Private Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, _
            ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, _
            ByVal dEntry As Double, ByVal bRound As Boolean) As Double
        Dim nPtsOffset As Single
        Dim dPrice As Double

        ' if no ATR periods are entered, use the default
        If nATRPeriods <= 0 Then nATRPeriods = DEFAULT_ATR

        ' Turns the offset into a price distance. ATR uses the average true range at the bar
        ' before nCalcRec, and percent uses the close of that bar. For example, 2 percent of a
        ' prior close of 50 is 1 point. A virtual level is used as the price itself.
        Select Case nUnit
            Case IOrder.enuOffsetUnit.enuOffsetUnitATR 'atrs
                nPtsOffset = CSng(dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods))
            Case IOrder.enuOffsetUnit.enuOffsetUnitPercent '%
                nPtsOffset = CSng(dOffset / 100 * oDP.Close(nCalcRec - 1))
            Case IOrder.enuOffsetUnit.enuOffsetUnitPoints 'pts
                nPtsOffset = CSng(dOffset)
            Case IOrder.enuOffsetUnit.enuOffsetVirtualLevel, IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                dPrice = dOffset
        End Select

        ' Applies the distance to the basis for the direction. A prior-fill direction above an
        ' entry of 100 with 1 point gives 101. A direction not listed leaves the price at 0.
        If nUnit <> IOrder.enuOffsetUnit.enuOffsetVirtualLevel And nUnit <> IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then
            Select Case nDirection
                Case IOrder.enuOffsetDirection.enuAboveClose
                    dPrice = oDP.Close(nCalcRec) + nPtsOffset
                Case IOrder.enuOffsetDirection.enuAboveHigh
                    dPrice = oDP.High(nCalcRec) + nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowClose
                    dPrice = oDP.Close(nCalcRec) - nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowLow
                    dPrice = oDP.Low(nCalcRec) - nPtsOffset
                Case IOrder.enuOffsetDirection.enuAbovePriorFill
                    dPrice = dEntry + nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowPriorFill
                    dPrice = dEntry - nPtsOffset
                Case IOrder.enuOffsetDirection.enuAboveClosePrior
                    dPrice = oDP.Close(nCalcRec - 1) + nPtsOffset
                Case IOrder.enuOffsetDirection.enuAboveHighPrior
                    dPrice = oDP.High(nCalcRec - 1) + nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowClosePrior
                    dPrice = oDP.Close(nCalcRec - 1) - nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowLowPrior
                    dPrice = oDP.Low(nCalcRec - 1) - nPtsOffset
                Case IOrder.enuOffsetDirection.enuBelowOpen
                    dPrice = oDP.Open(nCalcRec) - nPtsOffset
                Case IOrder.enuOffsetDirection.enuAboveOpen
                    dPrice = oDP.Open(nCalcRec) + nPtsOffset
            End Select
        End If

        'round the price to tick
        If bRound Then
            GetPriceFromOffset = RoundPrice(dPrice, oDP.TickSize)
        Else
            GetPriceFromOffset = dPrice
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetPriceFromOffset: it expresses the distance from the direction's basis to
    ''' dLevel in the given unit. Below directions flip the sign, so a level beyond the basis in the
    ''' named direction is positive. With an entry of 100, a level of 105 is 5 points above; a level
    ''' of 95 is 5 points below, and 105 measured below gives -5, which MouseMove turns positive
    ''' with Abs.
    ''' </summary>
    Private Function CalculateOffset(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nDirection As IOrder.enuOffsetDirection, _
            ByVal nUnit As IOrder.enuOffsetUnit, ByVal nATRPeriods As Integer, ByVal dEntry As Double, ByVal dLevel As Double, _
            ByVal dTickSize As Double, ByVal bRoundToTick As Boolean) As Double
        Dim dBasis As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.enuAboveClose
                dBasis = oDP.Close(nRec)
            Case IOrder.enuOffsetDirection.enuAboveHigh
                dBasis = oDP.High(nRec)
            Case IOrder.enuOffsetDirection.enuBelowClose
                dBasis = oDP.Close(nRec)
            Case IOrder.enuOffsetDirection.enuBelowLow
                dBasis = oDP.Low(nRec)
            Case IOrder.enuOffsetDirection.enuAbovePriorFill, IOrder.enuOffsetDirection.enuBelowPriorFill
                dBasis = dEntry
            Case IOrder.enuOffsetDirection.enuAboveClosePrior, IOrder.enuOffsetDirection.enuBelowClosePrior
                dBasis = oDP.Close(nRec - 1)
            Case IOrder.enuOffsetDirection.enuAboveHighPrior
                dBasis = oDP.High(nRec - 1)
            Case IOrder.enuOffsetDirection.enuBelowLowPrior
                dBasis = oDP.Low(nRec - 1)
            Case IOrder.enuOffsetDirection.enuBelowOpen, IOrder.enuOffsetDirection.enuAboveOpen
                dBasis = oDP.Open(nRec)
        End Select

        'round the basis and level to tick if requested
        If bRoundToTick Then
            dBasis = RoundPrice(dBasis, dTickSize)
            dLevel = RoundPrice(dLevel, dTickSize)
        End If

        Select Case nUnit
            Case IOrder.enuOffsetUnit.enuOffsetUnitATR
                ' Uses the ATR at the bar before nRec, the same bar GetPriceFromOffset uses, so
                ' the two functions invert each other.
                CalculateOffset = CalculateATROffset(nDirection, oDP.ATREx(nRec - 1, nATRPeriods), dLevel, dBasis)
            Case IOrder.enuOffsetUnit.enuOffsetUnitPercent
                CalculateOffset = CalculatePercentOffset(nDirection, dLevel, dBasis)
            Case IOrder.enuOffsetUnit.enuOffsetUnitPoints
                CalculateOffset = CalculatePointsOffset(nDirection, dLevel, dBasis)
            Case IOrder.enuOffsetUnit.enuOffsetVirtualLevel, IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                CalculateOffset = dLevel
        End Select

    End Function

    ''' <summary>
    ''' Divides the signed distance by the ATR. For example, a level of 105 above an entry of 100
    ''' with an ATR of 2.5 gives 2. A direction not listed returns 0.
    ''' </summary>
    Private Function CalculateATROffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dATR As Single, ByVal dLevel As Double, ByVal dBasis As Double) As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.enuAboveClose
                CalculateATROffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.enuAboveClosePrior
                CalculateATROffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.enuAboveHigh
                CalculateATROffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.enuAboveHighPrior
                CalculateATROffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.enuBelowClose
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuBelowClosePrior
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuBelowLow
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuBelowLowPrior
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuAbovePriorFill
                CalculateATROffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.enuBelowPriorFill
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuBelowOpen
                CalculateATROffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.enuAboveOpen
                CalculateATROffset = (dLevel - dBasis) / dATR
        End Select

    End Function

    ''' <summary>
    ''' Expresses the signed distance as a percentage of the basis. For example, a level of 210
    ''' above a basis of 200 gives 5. A direction not listed returns 0.
    ''' </summary>
    Private Function CalculatePercentOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.enuAboveClose
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuAboveClosePrior
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuAboveHigh
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuAboveHighPrior
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowClose
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowClosePrior
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowLow
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowLowPrior
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuAbovePriorFill
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowPriorFill
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuBelowOpen
                CalculatePercentOffset = (dBasis - dLevel) / dBasis * 100
            Case IOrder.enuOffsetDirection.enuAboveOpen
                CalculatePercentOffset = (dLevel - dBasis) / dBasis * 100
        End Select
    End Function

    ''' <summary>
    ''' The signed distance in price points; above directions measure level minus basis, and below
    ''' directions measure basis minus level.
    ''' </summary>
    Private Function CalculatePointsOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.enuAboveClose
                CalculatePointsOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.enuAboveClosePrior
                CalculatePointsOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.enuAboveHigh
                CalculatePointsOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.enuAboveHighPrior
                CalculatePointsOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.enuBelowClose
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuBelowClosePrior
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuBelowLow
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuBelowLowPrior
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuAbovePriorFill
                CalculatePointsOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.enuBelowPriorFill
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuBelowOpen
                CalculatePointsOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.enuAboveOpen
                CalculatePointsOffset = dLevel - dBasis
        End Select
    End Function

    ''' <summary>
    ''' Rounds a price to the nearest multiple of the tick. A zero price or a non-positive tick is
    ''' returned unchanged.
    ''' </summary>
    Private Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double
        Dim nLength As Integer
        If dLevel = 0 Then
            RoundPrice = dLevel
        ElseIf dTickSize <= 0 Then
            RoundPrice = dLevel
        Else
            ' Counts the tick's decimal places from its text form, using up to 15 places. For a
            ' whole tick such as 1 there is no point, and the length of the whole text is used,
            ' which still gives a whole number.
            Dim sTick As String = dTickSize.ToString("0.###############")
            nLength = sTick.Substring(sTick.IndexOf(".") + 1).Length
            ' CLng rounds the tick count with halves to even, and the final Math.Round removes
            ' float noise. For example, with a tick of 0.25, 100.3 becomes 401.2, then 401, then
            ' 100.25, and 100.125 becomes 400.5, then 400, then 100.
            RoundPrice = Math.Round(CLng(dLevel / dTickSize) * dTickSize, nLength)
        End If
    End Function

#End Region


    ''' <summary>
    ''' Creates the settings object before any other member can run, since nearly every property and
    ''' method reads moSettings without a null check.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsFulcrum
    End Sub

End Class
