Imports System.Runtime.InteropServices

''' <summary>
''' Represents order strategy object, describing position entry/exit process.
''' </summary>
<Guid("A9F76FED-76A8-4739-A826-E1CA8A71330B")> _
    Public Interface IOrderStrategy
    ''' <summary>
    ''' True if position direction is long; False if it is short.
    ''' </summary>
    ''' <remarks></remarks>
    Property IsLong() As Boolean

    ''' <summary>
    ''' Signal bar date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property SigEntryDate() As Date

    ''' <summary>
    ''' Signal entry time mask.
    ''' </summary>
    ''' <remarks></remarks>
    Property SigEntryMask() As Integer

    ''' <summary>
    ''' Order generation entry date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property EntryDate() As Date

    ''' <summary>
    ''' Order generation entry time mask.
    ''' </summary>
    ''' <remarks></remarks>
    Property EntryMask() As Integer

    ''' <summary>
    ''' Signal bar date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property SigExitDate() As Date

    ''' <summary>
    ''' Signal exit time mask.
    ''' </summary>
    ''' <remarks></remarks>
    Property SigExitMask() As Integer

    ''' <summary>
    ''' Order generation exit date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property ExitDate() As Date

    ''' <summary>
    ''' Order generation exit time mask.
    ''' </summary>
    ''' <remarks></remarks>
    Property ExitMask() As Integer

End Interface
