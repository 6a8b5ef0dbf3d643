''' <summary>
''' Double-precision twin of TypeIVParams, with the same eight fields in the same order.
''' </summary>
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
