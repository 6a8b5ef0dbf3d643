Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Mouse pointer control object interface used to globally update all mouse pointers when required.
''' </summary>
''' <remarks></remarks>
<Guid("DE084A76-E181-4CCD-8F8F-7F100FB35FDC")> _
Public Interface INSMouse
    ''' <summary>
    ''' Shows the busy (hourglass) mouse pointer.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Busy()
    ''' <summary>
    ''' Shows the default mouse pointer.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Done()
    ''' <summary>
    ''' Resets the mouse pointer.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Reset()
    ''' <summary>
    ''' Shows the busy (hourglass) mouse pointer.
    ''' </summary>
    ''' <remarks></remarks>
    Sub HourGlass()
    ''' <summary>
    ''' Default mouse pointer icon.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property DefaultMousePointer() As enuMousePointers
    ''' <summary>
    ''' Default mouse pointer icon.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MouseIcon() As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Current mouse pointer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Pointer() As enuMousePointers
    ''' <summary>
    ''' Returns True if drag operation is in effect.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Dragging() As Boolean
    ''' <summary>
    ''' Returns True if the current window supports drop.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property DropSupported() As Boolean
    ''' <summary>
    ''' Adds notifcation for sKey. CB Object must implement INSMouseCB
    ''' </summary>
    ''' <param name="oMouseCB"></param>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
    ''' <summary>
    ''' Removes notification for sKey.
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Sub RemoveNotify(ByVal sKey As String)
    Property Locked() As Boolean

End Interface
