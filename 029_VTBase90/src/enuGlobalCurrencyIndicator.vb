''' <summary>
''' Currency role markers 1 to 3, with 0 reserved as invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("8A9DA323-AD46-4595-89F1-7A7C7D51C854")> _
Public Enum enuGlobalCurrencyIndicator
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum
