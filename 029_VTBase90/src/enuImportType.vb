''' <summary>
''' Import sources 0 to 2, with -1 marking invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("5014CEFD-456B-4651-A000-04FC5A2D9EE9")> _
Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    ''' <summary>
    ''' Implicitly 3, the count of real import types.
    ''' </summary>
    NUMBER_IMPORT_TYPES
End Enum
