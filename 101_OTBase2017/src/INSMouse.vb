Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' Interface that defines the ability for a host to change the mouse pointer dynamically
''' To change the hosts mouse pointer call the Mouse object provided with the container
''' </summary>
<Guid("6949C4C8-6591-4012-A71A-B8797EB74D20")>
Public Interface INSMouse


    ''' <summary>Busy mouse pointer</summary>
    Sub Busy()

    ''' <summary>No longer busy mouse pointer</summary>
    Sub Done()

    ''' <summary>Normal mouse pointer</summary>
    Sub Reset()

    ''' <summary>Set hour glass mouse pointer</summary>
    Sub HourGlass()
    ''' <summary>The default mouse pointer when the user isn't engaging the chart.</summary>
    Property DefaultMousePointer() As enuMousePointers

    ''' <summary>The specific Icon to use when setting the pointer to <c>eCustom</c>.</summary>
    Property MouseIcon() As Cursor

    ''' <summary>
    ''' Pointer uses the same enuMousePointers values that INSMouseCB.UpdatePointer receives.
    ''' </summary>
    Property Pointer() As enuMousePointers

    Property Dragging As Boolean
    Property DropSupported As Boolean

    ''' <summary>
    ''' Callbacks are registered under a string key. RemoveNotify takes only that key, so
    ''' unregistering needs the same key used here.
    ''' </summary>
    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
    Sub RemoveNotify(ByVal sKey As String)

End Interface
