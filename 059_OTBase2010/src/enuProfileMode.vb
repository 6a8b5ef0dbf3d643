' enuEOD follows -1 implicitly, so EOD is 0, RT 1 and Test 2.
Imports System.Runtime.InteropServices

<Guid("5BC44DBC-4CBB-4AB5-A09E-3ADE54C4BFE8")> Public Enum enuProfileMode
  enuInvalid = -1
  enuEOD
  enuRT
  enuTest
End Enum
