' Declares COM-visible enums for import source types and indicator categories.
Imports System.Runtime.InteropServices

<GuidAttribute("78CDE055-9905-41D2-B45C-CD348E1DD9AF")>
Public Enum enuImportType
    ''' <summary>
    ''' Starting at -1 makes Excel 0, MDB 1 and Text 2, so NUMBER_IMPORT_TYPES comes out as 3, the
    ''' count of valid types; a new type must go before it.
    ''' </summary>
    enuImportInvalid = -1
    enuImportTypeExcel
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<GuidAttribute("C52E4DF2-F3B6-41CE-8A5F-62ACAEC731CF")>
Public Enum enuIndicatorType
    enuIndicatorTypeUnknown
    enuIndicatorTypePriceBased
    enuIndicatorTypePriceEnvelope
    enuIndicatorTypeZeroBased
    enuIndicatorTypeOscillator
    enuIndicatorTypeLevel
    enuIndicatorTypeAccumulation
    enuIndicatorTypeCustomFilter
    enuIndicatorTypeVolumeBased
End Enum
