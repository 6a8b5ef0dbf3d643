' When real-time starts: always (0), enuRTProfile (1) or manually (2).
Imports System.Runtime.InteropServices

<Guid("1E23D778-75A0-4705-B116-8D44DEEDEF78")> Public Enum enuRTStartup
  enuAlways = 0
  enuRTProfile = 1
  enuManual = 2
End Enum
