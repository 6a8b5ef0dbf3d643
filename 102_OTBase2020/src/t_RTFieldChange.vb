Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout keeps field order for COM. aoValues(i) holds the value of anFields(i). A
''' VariantBool passes True as -1, and both arrays are Nothing until allocated.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
<Guid("4B9ACD3F-7478-4CED-A098-CD770E21D21F")> _
Public Structure t_RTFieldChange
    ''' <summary>
    ''' Length of arrays that follow
    ''' </summary>
    ''' <remarks></remarks>
    Dim nNumFields As Short
    ''' <summary>
    ''' Array of field names that changed; Field enumerations are defined in enuField
    ''' </summary>
    ''' <remarks></remarks>
    Dim anFields() As enuField
    ''' <summary>
    ''' array of values corresponding to fields
    ''' </summary>
    ''' <remarks></remarks>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> _
    Dim aoValues() As Object
    ''' <summary>
    ''' whether this is a correction
    ''' </summary>
    ''' <remarks></remarks>
    <MarshalAs(UnmanagedType.VariantBool)> _
    Dim bCorrection As Boolean

End Structure
