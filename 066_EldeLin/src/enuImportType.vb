' Import file kinds; -1 marks an invalid kind.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("7F4DB82D-B369-4727-B44E-D87D20875777")> Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel
    enuImportTypeMDB
    enuImportTypeText
    ''' <summary>
    ''' Equals 3, the count of the valid import types 0 to 2.
    ''' </summary>
    NUMBER_IMPORT_TYPES
End Enum
