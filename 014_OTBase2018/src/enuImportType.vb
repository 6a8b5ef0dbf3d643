''' <summary>
''' Import formats numbered 0 to 2, with -1 invalid and NUMBER_IMPORT_TYPES holding the count, 3.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("5E79DF83-BCB2-4C57-8A90-3289F81A3169")> _
Public Enum enuImportType
    enuImportInvalid = -1

    enuImportTypeExcel = 0
    enuImportTypeMDB = 1
    enuImportTypeText = 2

    NUMBER_IMPORT_TYPES = 3
End Enum
