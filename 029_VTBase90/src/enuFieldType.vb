<System.Runtime.InteropServices.Guid("57459B24-7BA8-4C26-9DA2-40AE59CC2514")> _
Public Enum enuFieldType
    ''' <summary>
    ''' String and Binary both carry ty_c*length, so that code alone cannot tell them apart.
    ''' </summary>
    enuFieldTypeString = 0 'ty_c*length
    enuFieldTypeDate = 1 'ty_e
    enuFieldTypeBoolean = 2 'ty_yn
    enuFieldTypeLong = 3 'ty_long
    enuFieldTypeSingle = 4 'ty_single
    enuFieldTypeDouble = 5 'ty_double
    enuFieldTypeBinary = 6 'ty_c*length
End Enum
