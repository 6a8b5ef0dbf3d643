' Indexes properties of a three-point line object: width, color and style, three date and price
' pairs, and a tag, 0 to 9.
Imports System.Runtime.InteropServices

'Line Properties
<Guid("444FA656-5425-4c4d-87A3-19CE9F865838")> Public Enum enuPitchforkProp
  enuLinePropLineWidth = 0
  enuLinePropLineColor = 1
  enuLinePropLinetyle = 2
  enuLinePropDate1 = 3
  enuLinePropDate2 = 4
  enuLinePropDate3 = 5
  enuLinePropPrice1 = 6
  enuLinePropPrice2 = 7
  enuLinePropPrice3 = 8
  enuLinePropTag = 9
End Enum
