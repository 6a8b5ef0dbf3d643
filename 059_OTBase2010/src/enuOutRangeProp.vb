' Indexes the properties of a drawn line or graph object, 0 to 12 with no gaps, held as a 16-bit
' Short rather than Integer.
Imports System.Runtime.InteropServices

<Guid("08A94FB7-6D61-43dc-A750-ACBE70CF8E83")> Public Enum enuOutRangeProp As Short
  enuLinePropStyle = 0
  enuLinePropWidth = 1
  enuLinePropColor = 2
  enuLinePropDate1 = 3
  enuLinePropDate2 = 4
  enuLinePropPrice1 = 5
  enuLinePropPrice2 = 6
  enuLinePropPriceR1 = 7
  enuLinePropPriceR2 = 8
  enuLinePropTag = 9
  enuLinePropAlert = 10
  enuLinePropAlertEnabled = 11
  enuGraphPoints = 12

End Enum
