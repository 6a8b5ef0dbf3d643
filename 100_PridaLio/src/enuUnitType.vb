Imports System.Runtime.InteropServices

''' <summary>
''' Unit of a measured value: price (1) or return (2).
''' </summary>
<Guid("62AC15BC-A233-4632-A6B0-5C45AF141097")> Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum
