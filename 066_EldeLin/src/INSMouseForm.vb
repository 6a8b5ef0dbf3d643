Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Used solely for the purpose of reading current properties of the form or user control.
''' Setting properties should be done directly in the object using its own interface.
''' </summary>
''' <remarks></remarks>
<Guid("572D13EB-F661-4520-9C25-DFEC630CBCA2")> _
<CLSCompliant(False)> _
Public Interface INSMouseForm

    ''' <summary>
    ''' Returns or sets the current mouse pointer for a control or a form. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MousePointer() As enuMousePointers

    ''' <summary>
    ''' Gets or sets a custom mouse icon.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property MouseIcon() As stdole.IPictureDisp

End Interface
