' Z-order layers numbered 0 to 3 from Back through FrontFront.
Option Explicit On

<System.Runtime.InteropServices.Guid("5E895C0F-46F5-491E-B7EA-8CC615576A81")> _
Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum
