Imports System.Runtime.InteropServices
' The scroll direction and event handler of IScrollbar.vb; EldeLin holds them, so this file stays out of this build.

<ComVisible(True)>
<Guid("2A393BA4-125E-42C8-B1E4-2EDE7EFD7352")>
Public Enum ScrollDirection
    ''' <summary>
    ''' Horizontal is 0 and the default.
    ''' </summary>
    Horizontal
    Vertical
End Enum

''' <summary>
''' Matches the signature of Change and Scroll, so one handler can serve both.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
