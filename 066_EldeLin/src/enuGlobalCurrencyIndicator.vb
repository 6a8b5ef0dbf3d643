' Whether a currency is base, counter or absent; 0 is enuInvalid.
Option Explicit On
Option Strict On

<System.Runtime.InteropServices.Guid("14CACB2C-BD62-4982-8098-A214ADAE6C6D")> Public Enum enuGlobalCurrencyIndicator
    enuInvalid
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum
