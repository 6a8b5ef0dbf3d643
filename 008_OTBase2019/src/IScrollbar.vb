' Declares a scrollbar contract, tagged with a fixed Guid for COM. It covers Integer position and
' size, a Single value range with small and large steps, an orientation, and Change and Scroll
' events that carry ScrollbarEventArgs.
Imports System.Runtime.InteropServices

<Guid("31CC1BBD-C6FF-4FA8-9814-FDA7177BBF8D")> _
Public Interface IScrollbar
    Event Change(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
    Event Scroll(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

    Property Left As Integer
    Property Top As Integer
    Property Width As Integer
    Property Height As Integer

    Property Value As Single
    Property Minimum As Single
    Property Maximum As Single

    Property SmallChange As Single
    Property LargeChange As Single

    Sub UpdateData()

    Property Redraw As Boolean

    ''' <summary>
    ''' Defines or retrieves the orientation of the scrollbar.
    ''' </summary>
    Property Direction As ScrollDirection


End Interface
