Imports System.Runtime.InteropServices

''' <summary>
''' Describe the type of filtering from statistics window
''' </summary>
''' <remarks></remarks>
<Guid("70713C43-04FD-40AE-9A49-7F8EB278DCA5")> _
Public Structure TypeStatisticsFilters
    ''' <summary>
    ''' Dim fields in a Structure are Public, like the Public fields elsewhere.
    ''' </summary>
    Dim nNumberOfEntries As Integer
    Dim nNumberOfExits As Integer
    Dim bHasExits As Boolean
End Structure
