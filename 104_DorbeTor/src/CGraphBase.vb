''' <summary>
''' Abstract graph object implementing IOTGraph. Private bi members receive interface-typed calls
''' and forward them to public members typed with COTDPBase and Byte(), which subclasses implement
''' for drawing, mouse handling, properties and settings. Optional events such as double-click,
''' keys, mouse move and scroll return False by default, and several hooks do nothing. The shared
''' state is the data provider, the scale passed to every coordinate conversion, and the hidden
''' flag. DrawTrendLine lets subclasses draw a two-point line cut or extended to the drawing
''' rectangle according to the graph type.
''' </summary>
Public MustInherit Class CGraphBase
    Implements IOTGraph

#Region "Methods you must implement in your subclass"
    Public MustOverride Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    Public MustOverride Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

    Public MustOverride ReadOnly Property IsEmpty() As Boolean

    Public MustOverride Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

    Public MustOverride Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

    Public MustOverride ReadOnly Property Name() As String Implements IOTGraph.Name

    Public MustOverride Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties

    Public MustOverride Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties

    Public MustOverride Property Selected() As Boolean

    Public MustOverride Function GetSettings() As Byte()

    Public MustOverride Sub SetSettings(ByVal oValue As Byte())

    Public MustOverride Function GetTag() As Object

    Public MustOverride Sub SetTag(ByVal oValue As Object)

    Public MustOverride ReadOnly Property [Type]() As enuGraphType
#End Region

#Region "INSGraph interface properties and methods"
    ' INSGraph Methods
    Property DataObject() As COTDPBase
        Get
            Return moDP
        End Get
        Set(ByVal Value As COTDPBase)
            moDP = Value
        End Set
    End Property

    Overridable Property HiddenEx() As Boolean
        Get
            Return mbHidden
        End Get
        Set(ByVal Value As Boolean)
            mbHidden = Value
        End Set
    End Property

    ' INSGraph Events
    Overridable Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.DblClick
        Return False
    End Function

    ''' <summary>
    ''' With an empty body this and DoSettings return False, the default Boolean value.
    ''' </summary>
    Overridable Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.Delete

    End Function

    Overridable Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings

    End Function

    Overridable Property GraphScale() As Integer
        Get
            Return mlScale
        End Get
        Set(ByVal Value As Integer)
            mlScale = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False unless a subclass overrides it.
    ''' </summary>
    Overridable Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean

    End Function

    Overridable Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Return False
    End Function

    Overridable Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseMove
        Return False
    End Function

    Overridable Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Return False
    End Function

    Overridable Sub Refresh() Implements IOTGraph.Refresh

    End Sub

    ''' <summary>
    ''' Returns Nothing unless overridden.
    ''' </summary>
    Overridable ReadOnly Property PictureObject() As IOTPicture
        Get
            Return Nothing
        End Get
    End Property

    Overridable Sub Terminate() Implements IOTGraph.Terminate

    End Sub
#End Region

#Region "Variables and Constants"
    ''' <summary>
    ''' Backs both DataObject and the interface DataObject, so either setter replaces the same
    ''' provider.
    ''' </summary>
    Protected moDP As COTDPBase
    ''' <summary>
    ''' Passed as the scale argument to every user/device conversion in DrawTrendLine, so changing
    ''' GraphScale changes how that method maps coordinates.
    ''' </summary>
    Protected mlScale As Integer
    Protected mbHidden As Boolean

#End Region

#Region "IOTGraph Interfaces' Members"
    Private Property biDataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return DataObject
        End Get
        Set(ByVal Value As IOTDP)
            ' Implicit narrowing from IOTDP to COTDPBase; an object of another type raises
            ' InvalidCastException.
            DataObject = Value
        End Set
    End Property

    Private Sub biInitialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        Initialize(oPicture, oGraphManager, oDP)
    End Sub

    Private Function biIsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean Implements IOTGraph.IsOutdated
        Return IsOutdated(oDP, dMinX, dMaxX, fX1, fY1, fX2, fY2)
    End Function

    ' IOTGraph Properties
    Private Function biGetSettings() As Object Implements IOTGraph.GetSettings
        Return GetSettings()
    End Function

    Private Sub biSetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        ' CType throws InvalidCastException when the value is not a byte array; Nothing passes
        ' through as Nothing.
        Me.SetSettings(CType(oValue, Byte()))
    End Sub

#End Region

#Region "IOT Interface OK"

    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
    End Sub

    ' IOTGraph Properties
    Public ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            ' Always False for every subclass, since the property is not overridable.
            Return False
        End Get
    End Property
#End Region

#Region "Drawing helper functions"
    ''' <summary>
    ''' Draws a trend line given in user coordinates inside the device rectangle fOri_X, fOri_Y,
    ''' fWidth, fHeight. The graph type picks the extent: Segment keeps both endpoints and Line runs
    ''' edge to edge. Fulcrum, Ray and Support start at the first point and run to the second corner
    ''' edge chosen below.
    ''' </summary>
    Protected Sub DrawTrendLine( _
        ByVal nGraphType As enuGraphType, _
        ByVal oPCD As IOTPicture, _
        ByVal fOri_X As Single, _
        ByVal fOri_Y As Single, _
        ByVal fWidth As Single, _
        ByVal fHeight As Single, _
        ByVal mfX1 As Single, _
        ByVal mfY1 As Single, _
        ByVal mfX2 As Single, _
        ByVal mfY2 As Single, _
        ByVal nStyle As enuLineStyle, _
        ByVal nColor As Integer)

        Dim dX1 As Single
        Dim dX2 As Single
        Dim dY1 As Single
        Dim dY2 As Single
        Dim fPrjX1 As Single
        Dim fPrjY1 As Single
        Dim fPrjX2 As Single
        Dim fPrjY2 As Single
        Dim fXCrn1 As Single
        Dim fYCrn1 As Single
        Dim fXCrn2 As Single
        Dim fYCrn2 As Single
        Dim nMemoryStyle As enuLineStyle

        ' Lines whose user Y difference is under 0.0001 are treated as horizontal and handled in
        ' user X directly, which avoids the slope division below.
        If (Math.Abs(mfY2 - mfY1) < 0.0001) Then
            ' Line is horizontal
            If (mfX2 > mfX1) Then
                ' fXCrn2 is always the edge the line heads toward from point 1 to point 2: the
                ' right edge when X2 > X1, otherwise the left.
                fXCrn1 = oPCD.XDevToUser(fOri_X, mlScale)
                fXCrn2 = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
            Else
                fXCrn1 = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
                fXCrn2 = oPCD.XDevToUser(fOri_X, mlScale)
            End If

            ' A graph type not listed here leaves dX1 and dX2 at 0.
            Select Case nGraphType
                Case enuGraphType.enuGraphTypeSegment
                    dX1 = mfX1
                    dX2 = mfX2
                Case enuGraphType.enuGraphTypeFulcrum
                    dX1 = mfX1
                    dX2 = fXCrn2
                Case enuGraphType.enuGraphTypeLine
                    dX1 = fXCrn1
                    dX2 = fXCrn2
                Case enuGraphType.enuGraphTypeRay
                    dX1 = mfX1
                    dX2 = fXCrn2
                Case enuGraphType.enuGraphTypeSupport
                    dX1 = mfX1
                    dX2 = fXCrn2
            End Select
            ' No conversion is needed here because oPCD.Line is given user coordinates, as the
            ' slanted branch shows when it converts back.
            dY1 = mfY1
            dY2 = mfY2

        Else
            ' Line is slanted, we're interested in the screen coordinates of the lines
            fPrjX1 = oPCD.XUserToDev(mfX1, mlScale)
            fPrjX2 = oPCD.XUserToDev(mfX2, mlScale)
            fPrjY1 = oPCD.YUserToDev(mfY1, mlScale)
            fPrjY2 = oPCD.YUserToDev(mfY2, mlScale)

            ' fYCrn1 and fYCrn2 are the rectangle's two horizontal edges, and which is which
            ' depends on whether user Y rises from point 1 to point 2.
            If (mfY2 > mfY1) Then
                fYCrn1 = fOri_Y + fHeight
                fYCrn2 = fOri_Y
            Else
                fYCrn1 = fOri_Y
                fYCrn2 = fOri_Y + fHeight
            End If

            ' We extend the line to the selected extremities
            dX1 = fPrjX1 + (((fYCrn1 - fPrjY1) * (fPrjX2 - fPrjX1)) / (fPrjY2 - fPrjY1))
            ' Solves the line through the projected points at each edge's Y: x = x1 + (y - y1)(x2
            ' - x1)/(y2 - y1). With points (100, 200) and (150, 100) and edges 300 and 0, dX1 =
            ' 100 + 100*50/(-100) = 50 and dX2 = 100 + (-200)*50/(-100) = 200.
            dX2 = fPrjX1 + (((fYCrn2 - fPrjY1) * (fPrjX2 - fPrjX1)) / (fPrjY2 - fPrjY1))
            dY1 = fYCrn1
            dY2 = fYCrn2

            Select Case nGraphType
                Case enuGraphType.enuGraphTypeSegment
                    ' X1 & X2 -> We are only interested in the screen coordinates of the segment
                    dX1 = fPrjX1
                    dY1 = fPrjY1
                    dX2 = fPrjX2
                    dY2 = fPrjY2

                Case enuGraphType.enuGraphTypeFulcrum
                    ' X2 -> We're interested in the leftmost screen coordinate of the line segment + the part of the line that is displayed on screen
                    dX1 = fPrjX1
                    dY1 = fPrjY1

                ' Ray and Support use the same coordinates as Fulcrum: start at point 1 and keep
                ' the extended end dX2, dY2.
                Case enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSupport
                    ' X2 -> We're interested in the leftmost screen coordinate of the line segment + the part of the line that is displayed on screen
                    dX1 = fPrjX1
                    dY1 = fPrjY1

                Case enuGraphType.enuGraphTypeLine
                    ' X1-2 & Y1-2 -> All coordinates displayed on screen

            End Select

            ' Converts back to user coordinates because oPCD.Line is given user coordinates, as in
            ' the horizontal branch.
            dX1 = oPCD.XDevToUser(dX1, mlScale)
            dX2 = oPCD.XDevToUser(dX2, mlScale)
            dY1 = oPCD.YDevToUser(dY1, mlScale)
            dY2 = oPCD.YDevToUser(dY2, mlScale)
        End If

        ' Remember existing style, then specify new desired style
        nMemoryStyle = oPCD.LineStyle
        ' Restoring the saved style afterwards leaves the shared picture's style as it was for
        ' later drawing.
        oPCD.LineStyle = nStyle
        oPCD.Line(0, dX1, dY1, dX2, dY2, 0, nColor)

        ' Restore previous style
        oPCD.LineStyle = nMemoryStyle
    End Sub
#End Region

End Class
