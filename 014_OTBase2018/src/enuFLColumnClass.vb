''' <summary>
''' Column classes, with zero meaning no class and six named classes numbered one through six.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("38E87CA5-6C8C-4BBC-878C-3EB4B6C605E6")> _
Public Enum enuFLColumnClass

    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
    enuColumnClassOmniVest = 6
End Enum
