''' <summary>
''' Track kinds numbered 0 to 2 in order: Vote, System, Filter.
''' </summary>
<System.Runtime.InteropServices.Guid("0B4A9CA0-D1C8-46E8-90FC-10810559F888")> _
Public Enum enuTrackType
    enuTrackTypeVote = 0
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum
