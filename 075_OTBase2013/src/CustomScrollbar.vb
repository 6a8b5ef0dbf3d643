' Declares the scroll orientation enum and the delegate signature for scrollbar events, which
' passes the sender and a ScrollbarEventArgs.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B25624FE-43C9-4A4C-80E3-FD810D1FB0D0")> _
Public Enum ScrollDirection
    Horizontal
    Vertical
End Enum


#Region " Event subs (to handle ValueChanged and ClickButton events) "

''' <exclude/> _
Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

#End Region
