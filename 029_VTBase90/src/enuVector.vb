''' <summary>
''' Vector slots 0 to 22. Aux1 to Aux10 take slots 7 to 16, OpenInt sits at 17, and Aux11 to Aux15
''' resume at 18 to 22, so no single offset maps an Aux number to its slot.
''' </summary>
<System.Runtime.InteropServices.Guid("C69DED53-A5A3-48CD-8519-A71C4A5BFD22")> _
Public Enum enuVector As Integer
    enuVectorConOpLen = 0
    enuVectorConstant = 1
    enuVectorOpen = 2
    enuVectorHigh = 3
    enuVectorLow = 4
    enuVectorClose = 5
    enuVectorVolume = 6
    enuVectorAux1 = 7
    enuVectorAux2 = 8
    enuVectorAux3 = 9
    enuVectorAux4 = 10
    enuVectorAux5 = 11
    enuVectorAux6 = 12
    enuVectorAux7 = 13
    enuVectorAux8 = 14
    enuVectorAux9 = 15
    enuVectorAux10 = 16
    enuVectorOpenInt = 17
    enuVectorAux11 = 18
    enuVectorAux12 = 19
    enuVectorAux13 = 20
    enuVectorAux14 = 21
    enuVectorAux15 = 22
End Enum
