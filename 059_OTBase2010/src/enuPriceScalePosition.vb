Imports System.Runtime.InteropServices

''' <member name="enuPriceScaleLeft">The scale appears on the left side.</member>
<Guid("F9B54ABC-5B3B-4C1A-92E7-BA0C774B2AB2")> Public Enum enuPriceScalePosition
''' <member name="enuPriceScaleRight">The scale appears on the right side.</member>
  enuPriceScaleRight = 0
''' <member name="enuPriceScaleLeft">The scale appears on the left side.</member>
  enuPriceScaleLeft = 1
End Enum
