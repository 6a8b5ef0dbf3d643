<System.Runtime.InteropServices.GuidAttribute("FC947FA8-6D18-4F05-9E70-EF5A766AD8BD")> _
Public Enum enuPCDDrawMode

    ' constants describing ten drawing modes understood by the Windows API (though
    ' apparently code is not wildly use of them).  These constants must match the
    ' BinaryRasterOperation constants in API.Statics.
    enuDrawBlack = 1
    ''' <summary>
    ''' Values 1 to 16 match the Win32 R2_ raster codes used by SetROP2, e.g. enuDrawCopyPen 13 is
    ''' R2_COPYPEN.
    ''' </summary>
    enuDrawNotMergePen = 2
    enuDrawMaskNotPen = 3
    enuDrawNotCopyPen = 4
    enuDrawMaskPenNot = 5
    enuDrawNot = 6
    enuDrawXorPen = 7
    enuDrawNotMaskPen = 8
    enuDrawMaskPen = 9
    enuDrawNotXorPen = 10
    enuDrawNop = 11
    enuDrawMergeNotPen = 12
    enuDrawCopyPen = 13
    enuDrawMergePenNot = 14
    enuDrawMergePen = 15
    enuDrawWhite = 16

End Enum
