' Describes a bar period by its periodicity and compression, its base periodicity and compression,
' and flags for intraday, time-based and calculated periods, with editable descriptions.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

<Guid("D04F6EEB-1261-4195-9F52-5E6C4ADC50CF")> _
Public Interface IPeriod

    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Intraday() As Boolean
    ReadOnly Property TimeBased() As Boolean
    ReadOnly Property Calculated() As Boolean
    ReadOnly Property Parameters() As String
    Property Description() As String
    ''' <summary>
    ''' Each description has a TL counterpart and shorter variants, all settable independently.
    ''' </summary>
    Property DescriptionTL() As String
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String
    Property XShortDescriptionTL() As String

    Property NumBarsToLoad() As Integer

End Interface
