''' <summary>
''' Holds five IV readings labelled A to E, their average, and VolSum and OISum totals in Single;
''' TypeIVParamsDouble repeats the layout in Double.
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
