Imports System.Runtime.InteropServices

''' <summary>
''' Listener for position callbacks. P/L changes arrive through PositionUpdatedPL, which is separate
''' from PositionUpdated, and history changes arrive through their own three methods. Every callback
''' receives an IPosition, not its IPositionManager. Adding, removing or reordering members changes
''' the COM layout that clients built against this Guid rely on.
''' </summary>
<Guid("5AB6AEDE-0FB5-4504-952D-1F4F98C43DDC")> _
Public Interface IPositionEventsNotify
    ''' <summary>
    ''' Position added event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionAdded(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position removed event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionRemoved(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position updated event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionUpdated(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position updated P/L event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position history added event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position, its parent position manager and account, which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position history removed event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position, its parent position manager and account, which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Position history updated event
    ''' </summary>
    ''' <param name="oPosition">Contains data for the position, its parent position manager and account, which triggered the event</param>
    ''' <remarks></remarks>
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Notifier identifier
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String

End Interface
