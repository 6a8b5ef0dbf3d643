''' <summary>
''' Types a field's value can take, numbered from zero in declared order.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("A33433B2-CBD9-496C-BFED-8AA5EA4046F2")> _
Public Enum enuFieldType
    enuFieldTypeString
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong
    enuFieldTypeSingle
    enuFieldTypeDouble
    enuFieldTypeBinary
    enuFieldTypeAutoPrune
End Enum
