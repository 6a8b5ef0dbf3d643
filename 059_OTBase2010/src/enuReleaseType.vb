Imports System.Runtime.InteropServices

' 6/4/2010 - moved enunum out of oterrormgr as part of cross-referenced file cleanup
<Guid("FD2FD4A6-89CE-49F9-BDB2-1F67F07E509F")> Public Enum enuReleaseType
  ''' <summary>
  ''' Implicit values 0 to 4 in declaration order; reordering changes them.
  ''' </summary>
  ALPHARELEASE
  BETARELEASE
  AUTOBUILD
  PRERELEASE
  OFFICIALRELEASE
End Enum
