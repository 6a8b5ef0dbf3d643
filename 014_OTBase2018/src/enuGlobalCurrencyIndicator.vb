<System.Runtime.InteropServices.GuidAttribute("F30D4176-D661-4243-9C57-8049D1338858")> _
Public Enum enuGlobalCurrencyIndicator

    ''' <summary>
    ''' Zero marks an invalid or unset indicator; valid values are 1 to 3.
    ''' </summary>
    enuInvalid = 0

    enuGlobalCurrencyBase = 1

    enuGlobalCurrencyCounter = 2

    ' Symbol is neither a component of a Cross Pair nor is
    ' it a component of a Dollar Index.
    ''' <summary>
    ''' GlobalCurrencyNotPresent
    ''' </summary>
    enuGlobalCurrencyNotPresent = 3

End Enum
