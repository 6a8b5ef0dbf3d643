' Describes a bar period through read-only periodicity and compression, base periodicity and
' compression, intraday, time-based and calculated flags and a parameter string, plus settable
' display texts and the number of bars to load.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("81DECC18-8D9E-4337-8590-723F3A9C62CE")> _
Public Interface IPeriod

    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Int16

    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Int16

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

    Property NumBarsToLoad() As Int32

End Interface
