Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Describes the stops used in the system
''' </summary>
''' <remarks></remarks>
<Guid("6EA7C794-1123-45EF-81D8-9EE785D847B4")> _
Public Interface INSStopInfo

    ''' <summary>
    ''' Adds stop
    ''' </summary>
    ''' <param name="oStop"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AddStop(ByVal oStop As INSPlottable) As Integer
    ''' <summary>
    ''' Number of stops added to the system
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumStops() As Integer
    ''' <summary>
    ''' Gets if stop uses close information instead of OHLC to calculate
    ''' </summary>
    ''' <param name="nStop"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ''' <summary>
    ''' Information on when stop calculation is taking info
    ''' </summary>
    ''' <param name="nStop"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ''' <summary>
    ''' Unit type
    ''' </summary>
    ''' <param name="nStop"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ''' <summary>
    ''' Number of parameters
    ''' </summary>
    ''' <param name="nStop"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ''' <summary>
    ''' Parameter value
    ''' </summary>
    ''' <param name="nStop"></param>
    ''' <param name="nParam"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface
