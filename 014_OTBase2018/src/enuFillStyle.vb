''' <summary>
''' Values are 1 and 2, so zero is not a member.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("72942B80-13F6-4B04-9B44-615347259AF5")> _
Public Enum enuFillStyle

    ''' <summary>
    ''' Equivalent to vbFSTransparent
    ''' </summary>
    enuFillStyleTransparent = 1

    ''' <summary>
    ''' Equivalent to vbFSSolid
    ''' </summary>
    enuFillStyleOpaque = 2

End Enum
