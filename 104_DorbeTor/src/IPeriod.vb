' Declares a description of a bar period: read-only periodicity and compression, the base
' periodicity and compression, parameters, and flags for intraday, time-based and calculated
' periods, plus settable display descriptions in several lengths and a count of bars to load.
Imports System
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<Guid("716AC147-DFB4-4137-8775-E8F2609251E5")>
Public Interface IPeriod

    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Parameters() As String
    ReadOnly Property Intraday() As Boolean
    ReadOnly Property TimeBased() As Boolean
    ReadOnly Property Calculated() As Boolean
    Property Description() As String
    Property DescriptionTL() As String
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String
    Property XShortDescriptionTL() As String
    Property NumBarsToLoad() As Integer

End Interface
