''' <summary>
''' Base for chart graph objects behind IOTGraph. It keeps the data object and scale, gives False,
''' Nothing or empty defaults for most events and queries, and routes the interface members that use
''' interface types (data object, Initialize, IsOutdated, GetSettings, SetSettings) to the class's
''' own overloads by casting to COTDPBase or Byte(). Derived classes must supply drawing,
''' initialization, mouse down and up, properties, settings and tags. DrawTrendLine lets derived
''' classes draw a trend line clipped or extended to the drawing area according to a trend-line
''' graph type.
''' </summary>
Public MustInherit Class CGraphBase
    Implements IOTGraph
#Region " Variable declarations "
    Protected moDP As COTDPBase
    ''' <summary>
    ''' Scale passed to every user/device coordinate conversion in DrawTrendLine; read and written
    ''' through GraphScale.
    ''' </summary>
    Protected mlScale As Integer
#End Region
#Region " Public Properties "
    Public Property DataObject() As COTDPBase
        Get
            Return moDP
        End Get
        Set(ByVal oValue As COTDPBase)
            moDP = oValue
        End Set
    End Property

    Public Overridable Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.DblClick
        Return False
    End Function

    ''' <summary>
    ''' An empty Function body returns the Boolean default False; the same holds for DoSettings and
    ''' IsOutdated.
    ''' </summary>
    Public Overridable Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.Delete

    End Function

    Public Overridable Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings

    End Function

    Public Overridable Property GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mlScale
        End Get
        Set(ByVal Value As Integer)
            mlScale = Value
        End Set
    End Property

    Public Overridable Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean

    End Function

    Public Overridable Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Return False
    End Function

    Public MustOverride Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseDown

    Public Overridable Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseMove
        Return False
    End Function

    Public Overridable Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Return False
    End Function

    Public MustOverride Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseUp

    Public Overridable Sub Refresh() Implements IOTGraph.Refresh

    End Sub

    Public Overridable ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Sub Terminate() Implements IOTGraph.Terminate

    End Sub

#End Region

#Region " Private functions "
    Private Property IOTGraph_DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return Me.DataObject
        End Get
        Set(ByVal value As IOTDP)
            ' CType throws InvalidCastException when the value is not a COTDPBase; Nothing passes
            ' through.
            Me.DataObject = CType(value, COTDPBase)
        End Set
    End Property

    Private Sub IOTGraph_Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        Initialize(oPicture, oGraphManager, CType(oDP, COTDPBase))
    End Sub

    Private Function IOTGraph_IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean Implements IOTGraph.IsOutdated
        Return IsOutdated(CType(oDP, COTDPBase), dMinX, dMaxX, fX1, fY1, fX2, fY2)
    End Function

    Private Function IOTGraph_GetSettings() As Object Implements IOTGraph.GetSettings
        Return GetSettings()
    End Function

    Private Sub IOTGraph_SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        ' Settings arrive as Object and must be a Byte array, or Nothing, for the cast to succeed.
        SetSettings(CType(oValue, Byte()))
    End Sub
    Public Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move

    End Sub

    ''' <summary>
    ''' Not overridable, so every graph derived from this class reports False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Protected functions "
    ''' <summary>
    ''' mfX1 to mfY2 are the line's two points in user units, and fOri_X, fOri_Y, fWidth and fHeight
    ''' the drawing rectangle in device units; both branches below end with user-unit endpoints for
    ''' oPCD.Line.
    ''' </summary>
    Protected Sub DrawTrendLine(ByVal nGraphType As enuGraphType, ByVal oPCD As IOTPicture, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal mfX1 As Single, ByVal mfY1 As Single, ByVal mfX2 As Single, ByVal mfY2 As Single, ByVal nStyle As enuLineStyle, ByVal nColor As Integer)
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim nPrevLineStyle As enuLineStyle
        Dim fXLeft As Single
        Dim fYBottom As Single
        Dim fXRight As Single
        Dim fYTop As Single
        Dim fX1UFS As Single
        Dim fY1UFS As Single
        Dim fX2UFS As Single
        Dim fY2UFS As Single

        ' Lines whose user Y values differ by less than 0.0001 take this branch, which keeps equal
        ' Y values away from the slope division in the other branch.
        If Math.Abs(mfY2 - mfY1) < 0.0001 Then
            'horizontal line

            If mfX2 > mfX1 Then
                fXLeft = oPCD.XDevToUser(fOri_X, mlScale)
                fXRight = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
            Else
                fXLeft = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
                fXRight = oPCD.XDevToUser(fOri_X, mlScale)
            End If

            ' Both-directions keeps the original segment, ExtenInRight spans edge to edge, and the
            ' other three types run from point 1 to fXRight; an unknown type asserts and leaves
            ' both X ends at 0.
            Select Case CType(nGraphType, Integer)
                Case enuGraphType.enuGraphTrendLineExtenInBothDirections
                    fX1UFS = mfX1
                    fX2UFS = mfX2
                Case enuGraphType.enuGraphTrendLineExtenInLeft
                    fX1UFS = mfX1
                    fX2UFS = fXRight
                Case enuGraphType.enuGraphTrendLineExtenInRight
                    fX1UFS = fXLeft
                    fX2UFS = fXRight
                Case enuGraphType.enuGraphTrendLineCopLeft
                    fX1UFS = mfX1
                    fX2UFS = fXRight
                Case enuGraphType.enuGraphTrendLineCopRight
                    fX1UFS = mfX1
                    fX2UFS = fXRight
                Case Else

                    Debug.Assert(False, "Unknown graph type")

            End Select
            fY1UFS = mfY1
            fY2UFS = mfY2
        Else

            fX1 = oPCD.XUserToDev(mfX1, mlScale)
            fX2 = oPCD.XUserToDev(mfX2, mlScale)
            fY1 = oPCD.YUserToDev(mfY1, mlScale)
            fY2 = oPCD.YUserToDev(mfY2, mlScale)

            ' Assigns the rectangle's two horizontal edges to fYBottom and fYTop by whether the
            ' line rises in user units; the next step finds where the line meets each edge.
            If mfY2 > mfY1 Then
                fYBottom = fOri_Y + fHeight
                fYTop = fOri_Y
            Else
                fYBottom = fOri_Y
                fYTop = fOri_Y + fHeight
            End If

            ' Solves the line through the two device points for X at each edge's Y. Example:
            ' points (100,200) and (200,100), fOri_Y 0, fHeight 300 and a rising user line give
            ' fYBottom 300, fYTop 0, so fXLeft = 100 + 100*100/-100 = 0 and fXRight = 100 +
            ' (-200)*100/-100 = 300.
            fXLeft = fX1 + (fYBottom - fY1) * (fX2 - fX1) / (fY2 - fY1)
            fXRight = fX1 + (fYTop - fY1) * (fX2 - fX1) / (fY2 - fY1)

            ' Both-directions reverts to the two points, ExtenInRight keeps both edge crossings,
            ' and the other three start at point 1 and end at the crossing with fYTop.
            Select Case CType(nGraphType, Integer)
                Case enuGraphType.enuGraphTrendLineExtenInBothDirections
                    fXLeft = fX1
                    fYBottom = fY1
                    fXRight = fX2
                    fYTop = fY2
                Case enuGraphType.enuGraphTrendLineExtenInLeft
                    fXLeft = fX1
                    fYBottom = fY1
                Case enuGraphType.enuGraphTrendLineExtenInRight
                Case enuGraphType.enuGraphTrendLineCopLeft
                    fXLeft = fX1
                    fYBottom = fY1
                Case enuGraphType.enuGraphTrendLineCopRight
                    fXLeft = fX1
                    fYBottom = fY1
                Case Else 'Something went wrong
                    Debug.Assert(False, "Unknown graph type")
            End Select

            fX1UFS = oPCD.XDevToUser(fXLeft, mlScale)
            fX2UFS = oPCD.XDevToUser(fXRight, mlScale)
            fY1UFS = oPCD.YDevToUser(fYBottom, mlScale)
            fY2UFS = oPCD.YDevToUser(fYTop, mlScale)
        End If
        ' The previous line style is restored after drawing so later output on the same picture is
        ' unaffected.
        nPrevLineStyle = oPCD.LineStyle
        oPCD.LineStyle = nStyle
        oPCD.Line(0, fX1UFS, fY1UFS, fX2UFS, fY2UFS, nColor)
        oPCD.LineStyle = nPrevLineStyle
    End Sub
#End Region

#Region " IOTGraph interface implement "
    Public MustOverride Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
    ''' <summary>
    ''' Takes the concrete COTDPBase; the interface's Initialize reaches it through
    ''' IOTGraph_Initialize, which casts.
    ''' </summary>
    Public MustOverride Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
    Public MustOverride ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty
    Public MustOverride ReadOnly Property Name() As String Implements IOTGraph.Name
    Public MustOverride Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
    Public MustOverride Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    Public MustOverride Property Selected() As Boolean Implements IOTGraph.Selected
    ''' <summary>
    ''' Settings travel as byte arrays here; the interface exposes them as Object through
    ''' IOTGraph_GetSettings and IOTGraph_SetSettings.
    ''' </summary>
    Public MustOverride Function GetSettings() As Byte()
    Public MustOverride Sub SetSettings(ByVal oValue As Byte())
    Public MustOverride Function GetTag() As Object Implements IOTGraph.GetTag
    Public MustOverride Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
    Public MustOverride ReadOnly Property [Type]() As enuGraphType Implements IOTGraph.Type
#End Region

End Class
