' Declares a chart graph object. Initialize binds it to a picture, a graph manager and an IOTDP,
' and Draw renders records nStartRec to nEndRec inside a rectangle given by origin and size. The
' mouse, double-click and delete handlers receive the same origin and size values, and each
' returns a Boolean. Properties, settings and a tag are exchanged as untyped Object values.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("8B17FB8B-56A8-48E5-9E91-C19170815B21")> _
Public Interface IOTGraph

    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)
    Sub Terminate()
    ''' <summary>
    ''' Record bounds are Int32 indices; the rectangle is an origin plus width and height in Single
    ''' units.
    ''' </summary>
    Sub Draw( _
                ByVal Ori_X As Single, _
                ByVal Ori_Y As Single, _
                ByVal Width As Single, _
                ByVal Height As Single, _
                ByVal nStartRec As Int32, _
                ByVal nEndRec As Int32)

    'Event proxy - coordinates set in units for pixels in script
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    ''' <summary>
    ''' Unlike the other pointer handlers it gets no width or height, and it takes a Short key
    ''' rather than enuKeyMasks.
    ''' </summary>
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function DoSettings(ByVal oParent As Object) As Boolean

    Sub Refresh()

    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean

    'Copy/properties
    Function GetProperties(ByVal nPropId As Short) As Object
    ''' <summary>
    ''' Values travel as Object keyed by a Short property id, so a caller must know the runtime type
    ''' each id carries.
    ''' </summary>
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    'Properties
    ReadOnly Property Type() As enuGraphType
    Property GraphScale() As Integer
    ReadOnly Property Dirty() As Boolean

    Property Selected() As Boolean
    Property DataObject() As IOTDP
    ReadOnly Property PictureObject As IOTPicture

    'Settings
    Function GetSettings() As Object
    ''' <summary>
    ''' Settings also pass as Object, so GetSettings and SetSettings agree only on whatever runtime
    ''' type the implementation uses.
    ''' </summary>
    Sub SetSettings(ByVal oValue As Object)
    ReadOnly Property IsEmpty As Boolean

    'Tag for vendrossement wrapper
    Function GetTag() As Object
    Sub SetTag(ByVal oValue As Object)

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Takes a new position and size as Single values.
    ''' </summary>
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface
