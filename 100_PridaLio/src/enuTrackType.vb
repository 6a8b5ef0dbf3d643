Imports System.Runtime.InteropServices

''' <summary>
''' Names whether a track is a vote, a system or a filter.
''' </summary>
<Guid("FFA52B51-9C3C-42D1-AE70-61010B2D7DDA")> Public Enum enuTrackType
    enuTrackTypeVote = 0
    enuTrackTypeSystem = 1
    enuTrackTypeFilter = 2
End Enum
