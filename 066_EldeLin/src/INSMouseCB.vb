Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Interface used to notify mouse pointer change events.
''' </summary>
''' <remarks></remarks>
<Guid("367AF405-3131-41D9-8909-4F0E3E5D6C7E")> _
Public Interface INSMouseCB
    ''' <summary>
    ''' Notifies interested parties about change in mouse pointer.
    ''' </summary>
    ''' <param name="nPointer"></param>
    ''' <remarks></remarks>
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
