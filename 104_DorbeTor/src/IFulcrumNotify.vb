Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this listener's COM identity.
''' </summary>
<Guid("055A6FF3-6A64-4856-8552-5734033FE7BB")>
Public Interface IFulcrumNotify
    ReadOnly Property Name() As String

    '=========================================================
    ' Inputs:   oFulcrum
    ' Outputs:  None
    ' Returns:  Nothing
    ' Executes: Taking appropriate action when fulcrum fires
    ' Implemented: Yes - dateformnotify.vb
    ' Calls Tree: Draw.vb dateformnotify.FulcrumFired() <-- [FulcrumFired]
    '                       dateformnotify.vb ShowFulcrumZone()
    '                           dateformnotify.vb ShowFulcrumZone()()
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
