' Declares the COM-visible contract for one drawn object on a chart picture. Initialize binds it
' to an IOTPicture, an IOTGraphManager and an IOTDP, Draw renders a record range into a rectangle,
' and Terminate ends it. The mouse handlers, DblClick and Delete take an origin like Draw's, and
' all of them except MouseScroll also take a width and height; each returns a Boolean. KeyDown
' takes no coordinates.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface ---> IOTGraph
<Guid("6736252F-1C9A-4F2C-87DB-40508E7DC0BF")> Public Interface IOTGraph

    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)

    Sub Terminate()

    Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean
    Function DoSettings(ByVal oParent As Object) As Boolean
    Sub Refresh()

    ''' <summary>
    ''' Takes a data series, a date span and two points to decide whether the graph is outdated.
    ''' </summary>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean

    ''' <summary>
    ''' Properties are exchanged by a Short id with Object values, so callers and implementations
    ''' must agree on which id carries which type.
    ''' </summary>
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    ReadOnly Property Type() As enuGraphType
    Property GraphScale() As Integer
    ReadOnly Property Dirty() As Boolean
    Property Selected() As Boolean
    Property DataObject() As IOTDP
    ReadOnly Property PictureObject() As IOTPicture

    ''' <summary>
    ''' Settings travel as Object, so their shape is whatever the implementation defines.
    ''' </summary>
    Function GetSettings() As Object
    Sub SetSettings(ByVal oValue As Object)

    ReadOnly Property IsEmpty() As Boolean


    Function GetTag() As Object 'Returns user defined data
    Sub SetTag(ByVal oValue As Object) 'Sets user defined data

    ReadOnly Property Name() As String 'Name of the graph (used for Profile storage of setting)

    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface
