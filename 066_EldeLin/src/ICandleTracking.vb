''' <summary>
''' An interface for the CandleTracking class.
''' </summary>
Public Interface ICandleTracking

    ''' <summary>
    ''' Typed Short, as are MinimumOccurrences and MaximumOccurrences, so every count and threshold
    ''' here must fit in -32768 to 32767. A larger occurrence count cannot be reported through this
    ''' interface.
    ''' </summary>
    ReadOnly Property AddRemoveHysteresis() As Short

    ReadOnly Property AdditionalField() As String
    ReadOnly Property AdditionalFieldValue() As String

    ''' <summary>
    ''' Returns an ICollectionOfCriteria object containing the definitions for the candle-tracking criteria applied for the current ICandleTracking object.
    ''' </summary>
    ReadOnly Property CandleTrackingCriteria() As EldeLin.ICollectionOfCriteria

    ''' <summary>
    ''' True if the user has selected adding symbols if the number of occurrences of the candle pattern if greater than a threshold set by the user.
    ''' </summary>
    ReadOnly Property AddIfGreater() As Boolean

    ''' <summary>
    ''' MinimumOccurrences is applicable and has a value if the user has 
    ''' selected adding symbols if the number of occurrences of the 
    ''' candle pattern if greater than a threshold set by the user. It is the 
    ''' threshold value.
    ''' </summary>
    ''' <remarks>
    ''' If AddIfGreater is false, the value of MinimumOccurrences is irrelevant.
    ''' </remarks>
    ReadOnly Property MinimumOccurrences() As Short

    ''' <summary>
    ''' True if the user has selected removing symbols if the number of occurrences of the candle pattern if less than a threshold set by the user.
    ''' </summary>
    ReadOnly Property RemoveIfLess() As Boolean

    ''' <summary>
    ''' MaximumOccurrences is applicable and has a value if the user has 
    ''' selected removing symbols if the number of occurrences of the 
    ''' candle pattern if less than a threshold set by the user. It is the 
    ''' threshold value.
    ''' </summary>
    ''' <remarks>
    ''' If RemoveIfLess is false, the value of MaximumOccurrences is irrelevant.
    ''' </remarks>
    ReadOnly Property MaximumOccurrences() As Short
End Interface
