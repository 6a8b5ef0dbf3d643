' When modeling data updates: 1 to 3, with enuInvalid at 0.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B420FF9F-14FA-4adf-A31A-94209D7BAC89")> Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse
    enuOpenProfile
    enuManual
End Enum
