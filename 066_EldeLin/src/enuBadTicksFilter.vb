' Bad-tick filter choice. Members start at 1, so zero is not a member.
Imports System.Runtime.InteropServices

<Guid("D2A138F2-41C9-48FA-8983-6AFA1A52E4DB")> _
    Public Enum enuBadTicksFilter As Integer
    enuNone = 1
    enuDefault = 2
    enuVT7 = 3
    enuOT2008 = 4
End Enum
