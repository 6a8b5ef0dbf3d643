''' <summary>
''' Descriptor kinds 0 to 2; the enuVector member here is a value, separate from the enuVector enum.
''' </summary>
Public Enum enuVectorDescriptorType
    enuVectorBar = 0
    enuVector = 1
    enuGraph = 2
End Enum
