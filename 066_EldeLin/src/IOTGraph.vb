Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' Draw and every input function are given the graph area (Ori_X, Ori_Y, Width, Height) on each
''' call, so a graph receives its current layout with every event.
''' </summary>
<Guid("05866328-2C71-4148-8C3F-417AD59FB666")> _
Public Interface IOTGraph
    ' used to be notify
    ''' <summary>
    ''' called when getting instantiated by all clients
    ''' </summary>
    ''' <remarks></remarks>
    Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP)

    ''' <summary>
    ''' called when terminating
    ''' </summary>
    ''' <remarks></remarks>
    Sub Terminate()

    ''' <summary>
    ''' Draw the graph in the given space
    ''' </summary>
    ''' <remarks></remarks>
    Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

    ''' <summary>
    ''' mouse events bubbled to the graphs
    ''' </summary>
    ''' <param name="nButton"></param>
    ''' <param name="nShift"></param>
    ''' <param name="fX"></param>
    ''' <param name="fY"></param>
    ''' <returns>returns true if is moving/setting the graph itself</returns>
    ''' <remarks></remarks>
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' mouse events bubbled to the graphs
    ''' </summary>
    ''' <param name="nButton"></param>
    ''' <param name="nShift"></param>
    ''' <param name="fX"></param>
    ''' <param name="fY"></param>
    ''' <returns>returns true if is moving/setting the graph itself</returns>
    ''' <remarks></remarks>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' mouse events bubbled to the graphs
    ''' </summary>
    ''' <param name="nButton"></param>
    ''' <param name="nShift"></param>
    ''' <param name="fX"></param>
    ''' <param name="fY"></param>
    ''' <returns>returns true if is moving/setting the graph itself</returns>
    ''' <remarks></remarks>
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' Unlike the other input functions, MouseScroll takes only the origin, with no Width or
    ''' Height. Its nKey is a Short, not enuKeyMasks.
    ''' </summary>
    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean

    ''' <summary>
    ''' double-click routed by the graph manager when last-mouse-down object
    ''' </summary>
    ''' <param name="fX"></param>
    ''' <param name="fY"></param>
    ''' <returns>returns true to stop the graph manager from sending the event to the chart, otherwise false</returns>
    ''' <remarks></remarks>
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    '''  if the currently selected object wants to handle the key send it to it
    ''' </summary>
    ''' <returns>true if the object signals that it handled the key</returns>
    ''' <remarks></remarks>
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean

    ''' <summary>
    ''' if the currently selected object wants to handle the delete key
    ''' </summary>
    ''' <returns>true if the object signals that it handled the key</returns>
    ''' <remarks></remarks>
    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' displays the settings dialog of the object
    ''' </summary>
    ''' <remarks></remarks>
    Function DoSettings(ByVal oParent As Object) As Boolean

    ''' <summary>
    ''' refreshes the drawing
    ''' </summary>
    ''' <remarks></remarks>
    Sub Refresh()

    ''' <summary>
    ''' Returns true if the graph needs to fetch data from server
    ''' to update visible information however the current data object may miss these record
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <remarks></remarks>
    Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean

    ''' <summary>
    ''' Property values travel as Object keyed by a plain Short id. Because Option Strict is On in
    ''' this file's callers, they must convert the result explicitly.
    ''' </summary>
    Function GetProperties(ByVal nPropId As Short) As Object
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    ''' <summary>
    ''' returns the graph type
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property Type() As enuGraphType
    ''' <summary>
    ''' GraphScale holds an Int32 scale handle, the same kind IOTPicture's conversion functions take
    ''' as nScale.
    ''' </summary>
    Property GraphScale() As Int32

    ''' <summary>
    ''' should return true if drawing should be done, can be used to buffer the graph until drawing completed
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property Dirty() As Boolean

    ''' <summary>
    ''' should return true if underlying graph is selected or false if its deselected
    ''' </summary>
    ''' <remarks></remarks>
    Property Selected() As Boolean
    Property HiddenEx() As Boolean

    ' object properties
    Property DataObject() As IOTDP

    ReadOnly Property PictureObject() As IOTPicture
    ''' <summary>
    ''' Settings travel as Object here, as they do in IOTPicture's Get/SetDefaultSettings. The
    ''' object from one side must be of a type the other side accepts.
    ''' </summary>
    Function GetSettings() As Object
    Sub SetSettings(ByVal oValue As Object)

    ''' <summary>
    ''' returns true if graph doesn't draw anything and not manipulatable
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property IsEmpty() As Boolean

    ''' <summary>
    ''' returns tag for the graph, can be null
    ''' </summary>
    ''' <remarks></remarks>
    Function GetTag() As Object
    ''' <summary>
    ''' GetTag may return Nothing, so test the result before converting it.
    ''' </summary>
    Sub SetTag(ByVal oValue As Object)

    ''' <summary>
    ''' Returns the graph name
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Move takes a full rectangle, while the input functions take a point plus the area.
    ''' </summary>
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
End Interface
