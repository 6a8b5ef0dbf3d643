Imports System.Runtime.InteropServices

''' <summary>
''' Describes one bar periodicity and, through BasePeriodicity and BaseCompression, the periodicity
''' of the data it was built from. Periodicity, compression and the flags are read-only, while the
''' description texts and NumBarsToLoad can be set through this interface. Compression is a Short,
''' so a compression factor cannot exceed 32,767. Adding, removing or reordering members changes the
''' COM layout that clients built against this Guid rely on.
''' </summary>
<Guid("E8A49E2F-178F-4E36-9C5E-238B78EEBC43")> _
Public Interface IPeriod
    ''' <summary>
    ''' Returns the periodicity type for this object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Periodicity() As enuPeriodicity

    ''' <summary>
    ''' Returns periodicity compression factor; non-zero for intraday periodicities.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Compression() As Short

    ''' <summary>
    ''' Returns the periodicity type for the base data object used to create this object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property BasePeriodicity() As enuPeriodicity

    ''' <summary>
    ''' Returns the periodicity compression factor for the base data object used to create this object; non-zero for intraday periodicities.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property BaseCompression() As Short

    ''' <summary>
    ''' Returns True for intraday periodicities.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Intraday() As Boolean

    ''' <summary>
    ''' Returns True for time-based periodicities, False for tick-based products
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property TimeBased() As Boolean

    ''' <summary>
    ''' Returns True for periodicities calculated by OTAnalyzer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Calculated() As Boolean

    ''' <summary>
    ''' Returns parameters of the periodicity data if they exist for intraday periodicities.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Parameters() As String

    ''' <summary>
    ''' Gets or sets the periodicity description.
    ''' </summary>
    ''' <remarks></remarks>
    Property Description() As String

    ''' <summary>
    ''' Gets or sets the periodicity description.
    ''' </summary>
    ''' <remarks></remarks>
    Property DescriptionTL() As String

    ''' <summary>
    ''' Gets or sets the periodicity short description.
    ''' </summary>
    ''' <remarks></remarks>
    Property ShortDescription() As String

    ''' <summary>
    ''' Gets or sets the periodicity short description.
    ''' </summary>
    ''' <remarks></remarks>
    Property ShortDescriptionTL() As String

    ''' <summary>
    ''' Gets or sets the periodicity extra-short description.
    ''' </summary>
    ''' <remarks></remarks>
    Property XShortDescription() As String

    ''' <summary>
    ''' Gets or sets the periodicity extra-short description.
    ''' </summary>
    ''' <remarks></remarks>
    Property XShortDescriptionTL() As String

    ''' <summary>
    ''' Gets or sets default number of bars to load for this periodicity.
    ''' </summary>
    ''' <remarks></remarks>
    Property NumBarsToLoad() As Integer

End Interface
