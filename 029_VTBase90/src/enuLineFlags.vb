''' <summary>
''' Two Short flag values, 22 and 38; BF equals B plus 16.
''' </summary>
<System.Runtime.InteropServices.Guid("12043061-87BB-4EB9-B42F-8C0AC2BA031A")> _
Public Enum enuLineFlags As Short
    B = 22
    BF = 38
End Enum
