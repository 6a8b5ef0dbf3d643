' Declares a collection of stops. AddStop takes an INSPlottable and returns an Integer, and each
' other property is indexed by stop number, with ParamValue also indexed by parameter number.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("62C9C6F1-1996-450A-9A5B-557F6815AAB4")>
Public Interface INSStopInfo
    Function AddStop(ByVal oStop As INSPlottable) As Integer
    ReadOnly Property NumStops() As Integer
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
End Interface
