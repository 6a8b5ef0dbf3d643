''' <summary>
''' Single-precision set of five IV values, their average, and volume and open-interest sums.
''' </summary>
Public Structure TypeIVParams
    Public IVA As Single
    Public IVB As Single
    Public IVC As Single
    Public IVD As Single
    Public IVE As Single
    Public IVAvg As Single
    Public VolSum As Single
    Public OISum As Single
End Structure
