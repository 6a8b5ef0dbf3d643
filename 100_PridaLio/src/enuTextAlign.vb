Imports System.Runtime.InteropServices

''' <summary>
''' Text alignment values meant to be combined. Several names share 0 as the default.
''' </summary>
<Guid("9D460D28-B530-4A89-BA70-D4F3A76D687F")> Public Enum enuTextAlign
    enuTextAlignLeft = 0
    enuTextAlignRight = 2
    enuTextAlignCenter = 6
    enuTextAlignTop = 0
    enuTextAlignBottom = 8
    ''' <summary>
    ''' 24 is 16 Or 8, so an And test for the Bottom bit (8) is also true for BaseLine.
    ''' </summary>
    enuTextAlignBaseLine = 24
    enuTextAlignNoUpdateCP = 0
    enuTextAlignUpdateCP = 1
End Enum
