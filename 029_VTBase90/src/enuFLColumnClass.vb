''' <summary>
''' Column classes numbered 0 to 5, with 0 for no class.
''' </summary>
<System.Runtime.InteropServices.Guid("9DA5758A-3148-4D99-A35C-59292B503940")> _
Public Enum enuFLColumnClass
    ' column classes: 
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
End Enum
