' Declares a COM-visible bar period. It has read-only periodicity and compression with their base
' values, intraday, time-based and calculated flags, and a parameter string. It also has settable
' descriptions in several lengths and a bar count to load.
Imports System.Runtime.InteropServices

<Guid("CC50D03A-E3BC-484F-A96B-AAFCBD96B03A")>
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
