' After the -1 invalid value, stocks take 0, futures 1 and funds 2.
Imports System.Runtime.InteropServices

<Guid("463EDF3E-230C-41CE-AFAD-09147532D0A6")> Public Enum enuProfileType
  enuInvalid = -1
  enuStocks
  enuFutures
  enuFunds
End Enum
