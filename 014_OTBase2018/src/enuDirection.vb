''' <summary>
''' Down is 0, so a zero default means down.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("3EC94936-9330-4E32-B927-5FC7C3202F0C")> _
Public Enum enuDirection

    ''' <summary>
    ''' Equivalent to vbKeyDown
    ''' </summary>
    enuDirectionDown = 0

    ''' <summary>
    ''' Equivalent to vbKeyUp
    ''' </summary>
    enuDirectionUp = 1

End Enum
