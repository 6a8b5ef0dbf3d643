' Names the two scroll axes and the event-handler signature for scrollbar events that carry
' ScrollbarEventArgs.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("6F650330-3742-41F9-9E56-C2DA1B780815")> _
Public Enum ScrollDirection
    Horizontal
    Vertical
End Enum

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
