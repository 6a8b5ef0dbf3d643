' Declares a read-only view of a bar period: periodicity and compression, the base periodicity and
' compression, and flags for intraday, time-based and calculated periods. It also holds writable
' descriptions in three lengths, each with a TL variant, and a bar count to load.
Imports System.Runtime.InteropServices
<Guid("1E95D2AA-CB81-49EF-915A-C1B9D4394D61")> _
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
    Property DescriptionTL() As String
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String
    Property XShortDescriptionTL() As String
    Property NumBarsToLoad() As Integer

End Interface
