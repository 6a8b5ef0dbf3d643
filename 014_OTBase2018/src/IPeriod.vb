' Declares a bar period. It exposes periodicity and compression, a separate base periodicity and
' compression, flags for intraday, time-based and calculated periods, and description strings in
' three lengths, each with a TL variant.
Imports System.Runtime.InteropServices

<Guid("4B9C6B26-0D88-40AB-9225-6E0342B8143A")> Public Interface IPeriod
    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    'Periodicity and compression
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ''' <summary>
    ''' The base values are separate read-only properties, so a period can report a base that
    ''' differs from its own periodicity and compression.
    ''' </summary>
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short

    'Type
    ReadOnly Property Intraday() As Boolean
    ReadOnly Property TimeBased() As Boolean
    ReadOnly Property Calculated() As Boolean
    ReadOnly Property Parameters() As String

    'Descriptions
    Property Description() As String
    ''' <summary>
    ''' Each TL variant is a separate settable string beside its plain description.
    ''' </summary>
    Property DescriptionTL() As String
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String
    Property XShortDescriptionTL() As String

    'Number of bars to retrieve in intraday updates based on the periodicity
    Property NumBarsToLoad() As Integer

End Interface
