Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' GraphData returns a Byte array whose layout each strategy defines. The code that writes it and
''' the code that reads it must agree on that layout.
''' </summary>
<Guid("12E8AD56-95E3-496B-BE3F-0A19E594EBE3")> _
Public Interface IOTGraphNotify
    ''' <summary>
    ''' Notify of another graph being added to the picture
    ''' </summary>
    ''' <remarks></remarks>
    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)

    ''' <summary>
    ''' Notify of a graph being deleted
    ''' </summary>
    ''' <remarks></remarks>
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)

    ''' <summary>
    ''' Notify of a graph being changed (e.g. trade line changed, extended or shortened)
    ''' </summary>
    ''' <remarks></remarks>
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)

    ''' <summary>
    ''' Retrieve graph data that is strategy specific and custom
    ''' </summary>
    ''' <remarks></remarks>
    Function GraphData() As Byte()

    ''' <summary>
    ''' allows to send arbitrary data package to the realtime server along with the picture
    ''' </summary>
    ''' <remarks>can only be set once on client and global side</remarks>
    Property Tag() As Int32
End Interface
