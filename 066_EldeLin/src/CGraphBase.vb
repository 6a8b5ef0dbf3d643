' Provides the abstract base for chart graph objects that implement IOTGraph: it holds the data
' object, a scale and a hidden flag, and gives default handlers that return False or do nothing.
' Private wrappers convert the interface's IOTDP and Object arguments to COTDPBase and Byte(), and
' then call the public or abstract members that derived classes implement. DrawTrendLine is a
' helper for those classes. It takes two user-space endpoints and a graph type, computes the
' endpoints actually drawn by extending the line to the drawing area's edges where the type calls
' for it, and then draws with a temporary line style.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices


Public MustInherit Class CGraphBase
    Implements IOTGraph

#Region "Private data"

    ''' <summary>
    ''' Set through DataObject or the interface's DataObject wrapper.
    ''' </summary>
    Protected moDP As COTDPBase
    ''' <summary>
    ''' Scale argument passed to every coordinate conversion in DrawTrendLine, exposed as
    ''' GraphScale.
    ''' </summary>
    Protected mlScale As Integer
    Protected mbHidden As Boolean

#End Region

#Region "IOTGraph iplementation"
    ''' <summary>
    ''' Origin, width and height describe the drawing area, and the two record numbers bound the
    ''' records to draw.
    ''' </summary>
    Public MustOverride Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
    Public MustOverride Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
    Public MustOverride ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty
    Public MustOverride Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseDown
    Public MustOverride Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseUp
    Public MustOverride ReadOnly Property Name() As String Implements IOTGraph.Name
    Public MustOverride Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
    Public MustOverride Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    Public MustOverride Property Selected() As Boolean Implements IOTGraph.Selected
    Public MustOverride Function GetSettings() As Byte()
    Public MustOverride Sub SetSettings(ByVal oValue As Byte())
    Public MustOverride Function GetTag() As Object Implements IOTGraph.GetTag
    Public MustOverride Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
    Public MustOverride ReadOnly Property Type() As enuGraphType Implements IOTGraph.Type

    ''' <summary>
    ''' Derived classes can also read moDP directly, because it is Protected.
    ''' </summary>
    Public Property DataObject() As COTDPBase
        Get
            Dim sNativeStack As String = String.Empty
            Try

                DataObject = moDP

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal value As COTDPBase)
            moDP = value
        End Set
    End Property

    Public Overridable Property HiddenEx() As Boolean Implements IOTGraph.HiddenEx
        Get
            Dim sNativeStack As String = String.Empty
            Try

                HiddenEx = mbHidden

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbHidden = Value
        End Set
    End Property

    ''' <summary>
    ''' DblClick, KeyDown, MouseMove and MouseScroll all report False, meaning not handled, unless a
    ''' derived class overrides them.
    ''' </summary>
    Public Overridable Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.DblClick
        Dim sNativeStack As String = String.Empty
        Try


            DblClick = False

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Overridable Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.Delete
        Dim sSymbol As String = String.Empty

        ' Returns the implicit function variable, which is never assigned, so the result is False.
        Return Delete

    End Function

    Public Overridable Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        Dim sSymbol As String = String.Empty

        ' As with Delete, this yields False unless overridden.
        Return DoSettings

    End Function

    Public Overridable Property GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Dim sNativeStack As String = String.Empty
            Try

                GraphScale = mlScale

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal value As Integer)
            mlScale = value
        End Set
    End Property

    Public Overridable Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As DateTime, ByVal dMaxX As DateTime, ByVal fXLeft As Single, ByVal fYBottom As Single, ByVal fXRight As Single, ByVal fYTop As Single) As Boolean
        Dim sSymbol As String = String.Empty

        ' Yields False, so a graph counts as current unless a derived class overrides this.
        Return IsOutdated

    End Function

    Public Overridable Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Dim sNativeStack As String = String.Empty
        Try


            KeyDown = False

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Overridable Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTGraph.MouseMove
        Dim sNativeStack As String = String.Empty
        Try


            MouseMove = False

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Overridable Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Dim sNativeStack As String = String.Empty
        Try


            MouseScroll = False

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Has no effect in the base, and Terminate is the same.
    ''' </summary>
    Public Overridable Sub Refresh() Implements IOTGraph.Refresh
        Dim sSymbol As String = String.Empty


    End Sub

    Public Overridable ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Dim sNativeStack As String = String.Empty
            Try


                ' The base keeps no picture reference, so this is Nothing unless overridden.
                PictureObject = Nothing

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property

    Public Overridable Sub Terminate() Implements IOTGraph.Terminate
        Dim sSymbol As String = String.Empty


    End Sub
#End Region

#Region "Wrapper functions for interface function arguments changes"
    Private Property IOTGraph_DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            IOTGraph_DataObject = DataObject
        End Get
        Set(ByVal Value As IOTDP)
            ' An IOTDP that does not derive from COTDPBase throws InvalidCastException here, and
            ' Nothing is stored as Nothing.
            DataObject = CType(Value, COTDPBase)
        End Set
    End Property

    Private Sub IOTGraph_Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        Initialize(oPicture, oGraphManager, CType(oDP, COTDPBase))
    End Sub

    Private Function IOTGraph_IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As DateTime, ByVal dMaxX As DateTime, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean Implements IOTGraph.IsOutdated
        IOTGraph_IsOutdated = IsOutdated(CType(oDP, COTDPBase), dMinX, dMaxX, fX1, fY1, fX2, fY2)
    End Function

    Private Function IOTGraph_GetSettings() As Object Implements IOTGraph.GetSettings
        IOTGraph_GetSettings = GetSettings()
    End Function

    Private Sub IOTGraph_SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        ' The interface passes settings as Object, and anything other than a Byte array or Nothing
        ' fails this cast.
        SetSettings(CType(oValue, Byte()))
    End Sub

#End Region

#Region "Deprecated functions"
    ''' <summary>
    ''' Implements the interface member but has no effect.
    ''' </summary>
    Public Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        Dim sSymbol As String = String.Empty


    End Sub

    Public ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Dim sNativeStack As String = String.Empty
            Try


                ' Always False, so callers never see a graph as needing a save through this
                ' property.
                Dirty = False

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property
#End Region

#Region "Utilities"
    ''' <summary>
    ''' Computes the drawn endpoints in one of two ways, depending on whether the line is level in
    ''' user Y. Segment keeps both ends, Fulcrum, Ray and Support keep the first end and extend
    ''' toward the second, and Line extends both ways; any other type leaves the computed ends at
    ''' zero in the level branch.
    ''' </summary>
    Protected Sub DrawTrendLine(ByVal nGraphType As enuGraphType, ByVal oPCD As IOTPicture, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal mfX1 As Single, ByVal mfY1 As Single, ByVal mfX2 As Single, ByVal mfY2 As Single, ByVal nStyle As enuLineStyle, ByVal nColor As Integer)
        Dim fX10 As Single
        Dim fX20 As Single
        Dim fY10 As Single
        Dim fY20 As Single
        Dim fOX1 As Single
        Dim fOY1 As Single
        Dim fOX2 As Single
        Dim fOY2 As Single
        Dim fPZoom As Single
        Dim fDY As Single
        Dim fDX As Single
        Dim nPrevStyle As enuLineStyle

        'Get actual yPos
        If Math.Abs(mfY2 - mfY1) < 0.0001 Then
            ' In this branch fPZoom and fDY hold the user X of the area's edges, with fDY being
            ' the edge on the side the line points to; for example, when mfX2 is less than mfX1,
            ' fDY is the left edge at fOri_X.
            If mfX2 > mfX1 Then
                fPZoom = oPCD.XDevToUser(fOri_X, mlScale)
                fDY = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
            Else
                fPZoom = oPCD.XDevToUser(fOri_X + fWidth, mlScale)
                fDY = oPCD.XDevToUser(fOri_X, mlScale)
            End If
            Select Case nGraphType
                Case enuGraphType.enuGraphTypeSegment
                    fOX1 = mfX1
                    fOX2 = mfX2

                Case enuGraphType.enuGraphTypeFulcrum
                    fOX1 = mfX1
                    fOX2 = fDY

                Case enuGraphType.enuGraphTypeLine
                    fOX1 = fPZoom
                    fOX2 = fDY

                Case enuGraphType.enuGraphTypeRay
                    fOX1 = mfX1
                    fOX2 = fDY

                Case enuGraphType.enuGraphTypeSupport
                    fOX1 = mfX1
                    fOX2 = fDY
            End Select
            ' A level line keeps its Y, so only the X ends change.
            fOY1 = mfY1
            fOY2 = mfY2

        Else
            ' Here fPZoom and fDY are the device X of the two endpoints, and fDX and fY2 are their
            ' device Y.
            fPZoom = oPCD.XUserToDev(mfX1, mlScale)
            fDY = oPCD.XUserToDev(mfX2, mlScale)

            fDX = oPCD.YUserToDev(mfY1, mlScale)
            Dim fY2 As Single = oPCD.YUserToDev(mfY2, mlScale)

            ' Chooses which vertical edge the extended line starts from and which it runs to,
            ' following the direction of the user Y change.
            If mfY2 > mfY1 Then
                fY10 = fOri_Y + fHeight
                fY20 = fOri_Y

            Else
                fY10 = fOri_Y
                fY20 = fOri_Y + fHeight
            End If

            ' Linear interpolation gives the device X where the line crosses each edge; for
            ' example, with ends (10,100) and (30,60) and edges at Y 200 and 0, the crossings are
            ' X -40 and X 60.
            fX10 = fPZoom + (fY10 - fDX) * (fDY - fPZoom) / (fY2 - fDX)
            fX20 = fPZoom + (fY20 - fDX) * (fDY - fPZoom) / (fY2 - fDX)
            ' Overwrites the edge points as needed: Segment restores both original ends, Fulcrum,
            ' Ray and Support restore only the first, and Line keeps both edge crossings.
            Select Case nGraphType
                Case enuGraphType.enuGraphTypeSegment
                    fX10 = fPZoom
                    fY10 = fDX
                    fX20 = fDY
                    fY20 = fY2

                Case enuGraphType.enuGraphTypeFulcrum
                    fX10 = fPZoom
                    fY10 = fDX

                Case enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSupport
                    fX10 = fPZoom
                    fY10 = fDX

                Case enuGraphType.enuGraphTypeLine

            End Select
            ' Results go back to user units because oPCD.Line is called with user coordinates.
            fOX1 = oPCD.XDevToUser(fX10, mlScale)
            fOX2 = oPCD.XDevToUser(fX20, mlScale)

            fOY1 = oPCD.YDevToUser(fY10, mlScale)
            fOY2 = oPCD.YDevToUser(fY20, mlScale)
        End If

        ' The picture's line style is saved and restored around the call, so later drawing on the
        ' same picture keeps its previous style.
        nPrevStyle = oPCD.LineStyle
        oPCD.LineStyle = nStyle
        oPCD.Line(0, fOX1, fOY1, fOX2, fOY2, 0, nColor)
        oPCD.LineStyle = nPrevStyle
    End Sub

#End Region

End Class
