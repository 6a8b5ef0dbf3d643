Imports System.Runtime.InteropServices
'!ABSTRACT Interface for Stops Class (A collection of Stop info)
<Guid("935EB239-A4B0-4F53-8B95-DD79D6992252")> Public Interface INSStopInfo
    ' Abstracted interface to Stop Info
    Function AddStop(ByVal oStop As INSPlottable) As Integer
    ''' <summary>
    ''' Each per-stop property below takes a stop index nStop; NumStops gives how many stops the
    ''' collection holds.
    ''' </summary>
    ReadOnly Property NumStops() As Integer
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ''' <summary>
    ''' This uses the enum nested in INSStops, so the two interfaces must stay in step.
    ''' </summary>
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface
