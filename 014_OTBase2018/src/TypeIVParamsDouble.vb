' Holds the same fields as TypeIVParams, in double precision instead of single.
#Region " Imports"


#End Region

Public Structure TypeIVParamsDouble
    Public IVA As Double
    Public IVB As Double
    Public IVC As Double
    Public IVD As Double
    Public IVE As Double
    Public IVAvg As Double
    Public VolSum As Double
    Public OISum As Double
End Structure
