Imports System.Runtime.InteropServices

<Guid("2F8F98AD-E367-4FB4-B2EA-655CCA86283C")> Public Enum enuTextAlign
  ' from winuser.h - used in graphs... taken from drawtext flags...
  enuTextAlignLeft = &H0
  enuTextAlignRight = &H2
  enuTextAlignCenter = &H6
  ''' <summary>
  ''' Top shares 0 with Left and NoUpdateCP, so no And test can detect it.
  ''' </summary>
  enuTextAlignTop = &H0
  enuTextAlignBottom = &H8
  ''' <summary>
  ''' BaseLine (&amp;H18) contains the Bottom bit (&amp;H8).
  ''' </summary>
  enuTextAlignBaseLine = &H18

  enuTextAlignNoUpdateCP = &H0
  enuTextAlignUpdateCP = &H1
End Enum
