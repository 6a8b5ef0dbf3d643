' Fill styles 1 and 2; a zero value is neither.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("4131FBCA-BEC2-4D50-A959-B5DA48D323A9")> Public Enum enuFillStyle
  enuFillStyleTransparent = 1
  enuFillStyleOpaque
End Enum
