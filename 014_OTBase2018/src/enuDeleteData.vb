''' <summary>
''' Implicit values 0, 1 and 2, so an unset variable equals enuDeleteNRecords.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("8665ACAC-F6EA-43BE-8A5E-9A2017B06AE2")> _
Public Enum enuDeleteData

    ''' <summary>
    ''' Deletes all but the last N bars or all older than N timeunits old
    ''' </summary>
    enuDeleteNRecords

    ''' <summary>
    ''' Deletes all data older than a certain date
    ''' </summary>
    enuDeletePastDate

    ''' <summary>
    ''' Deletes all data
    ''' </summary>
    enuDeleteAll
End Enum
