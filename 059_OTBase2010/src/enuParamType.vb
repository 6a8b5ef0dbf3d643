Imports System.Runtime.InteropServices

' this is just used to control ui input
<Guid("587707F7-EF7C-434D-82E2-248812615A30")> Public Enum enuParamType
  ''' <summary>
  ''' Values 0 to 6 are explicit; enuParamTypeFloat is 0.
  ''' </summary>
  enuParamTypeFloat = 0
  enuParamTypeInteger = 1
  enuParamTypeBoolean = 2
  enuParamTypeString = 3
  enuParamTypeEnum = 4
  enuParamTypePeriod = 5
  enuParamTypePlot = 6
End Enum
