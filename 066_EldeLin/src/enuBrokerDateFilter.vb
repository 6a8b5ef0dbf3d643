' Date filter for broker lists. -1 is invalid and 0 means not set yet.
Imports System.Runtime.InteropServices

<Guid("1C2D299D-00DE-4F2B-8B0D-E6CE6FA1EA55")> _
Public Enum enuBrokerDateFilter As Integer
    enuInvalid = -1
    enuNotSet = 0
    enuShowAll = 1
    enuShowToday = 2
    enuShowCustom = 3
End Enum
