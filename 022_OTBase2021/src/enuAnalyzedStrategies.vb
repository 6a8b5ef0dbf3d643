''' <summary>
''' enuNone is 0, which is the value of an unset field.
''' </summary>
<System.Runtime.InteropServices.Guid("CBA048EC-BC41-412D-A7EC-FB5B03C928F3")> _
Public Enum enuAnalyzedStrategies
    enuNone     'No strategy is analyzed (Not supported)
    enuAll    'All strategies are analyzed
    enuSpecified  'Strategies has to be specified and stored in asStrategies() 
End Enum
