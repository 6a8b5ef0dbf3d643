''' <summary>
''' Two directions where down is 0, so a default value means down.
''' </summary>
<System.Runtime.InteropServices.Guid("F31E7600-5F71-400B-9B06-E033E9A42A0E")> _
Public Enum enuDirection
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum
