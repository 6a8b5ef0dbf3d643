Option Strict Off
Option Explicit On
''' <summary>
''' Arrays start as Nothing; aoValues marshals as a SAFEARRAY of VARIANTs and bCorrection as
''' VARIANT_BOOL, whose True is -1.
''' </summary>
<Runtime.InteropServices.Guid("5621DF69-685F-40E7-8AF4-42C228B0AC47")> _
Public Structure t_RTFieldChange
    '.. indicates number of fields to update
    Dim nNumFields As Short
    '.. Fields that user is requesting to be changed
    Dim anFields As enuField()
    '.. values of user fields
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=Runtime.InteropServices.VarEnum.VT_VARIANT)> Public aoValues As Object()
    '.. flags a correction, which if true means that the db event, instead of doing an append, will just replace last record instead
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Public bCorrection As Boolean
End Structure
