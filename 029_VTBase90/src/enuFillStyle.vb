''' <summary>
''' Two fill modes, 1 and 2; zero matches neither.
''' </summary>
<System.Runtime.InteropServices.Guid("D5E00810-BC2E-497E-94C8-C41FE9039D4B")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum
