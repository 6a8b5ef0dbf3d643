' Groups five IV values, their average, and volume and open-interest sums in single precision.
#Region " Imports"


#End Region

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
