' Describes a bar period: periodicity and compression, a base periodicity and compression,
' intraday, time-based and calculated flags, and display texts in several lengths.
Imports System.Runtime.InteropServices

#Region "Period Interface"
<Guid("81DECC18-8D9E-4337-8590-723F3A9C62CE")> _
Public Interface IPeriod

#Region "Public Properties"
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
    ''' <summary>
    ''' NumBarsToLoad is the only non-text member callers can set; periodicity, compression and the
    ''' flags are read-only.
    ''' </summary>
    Property NumBarsToLoad() As Integer
#End Region

End Interface
#End Region
