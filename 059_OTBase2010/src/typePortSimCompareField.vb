Option Strict On
Option Explicit On


''' <summary>
''' One sort key for portfolio simulation results: the field to compare and its direction.
''' CEquityParameters.atSortOrder holds an array of these keys.
''' </summary>
<System.Runtime.InteropServices.Guid("EB393E8A-79EE-47B9-99EC-8862994C612A")> _
Public Structure typePortSimCompareField
    Dim nField As enuPortSimCompareField
    ' If bAscending = True we sort in ascending order if the generic is being used and a CompareTo returns -1 if this object belongs ahead of the comparison object. Also, it is assumed that the item
    ' being compared has a higher value than this object if the compare returns 1 and so if bAscending = true then the item being compared gets sorted after this object for a return of 1.
    Dim bAscending As Boolean

    Public Sub New(ByVal nField As enuPortSimCompareField, ByVal bAscending As Boolean)
        Me.nField = nField
        Me.bAscending = bAscending
    End Sub
End Structure
