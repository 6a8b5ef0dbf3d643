' Describes a bar period: its periodicity and compression, the base period behind it, intraday,
' time-based and calculated flags, and a parameter string. Only the descriptions at several
' lengths and NumBarsToLoad are writable.
Imports System.Runtime.InteropServices
<Guid("1066ED76-4799-4516-B3B6-A92A29213AF9")> _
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
