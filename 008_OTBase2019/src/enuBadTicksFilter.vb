Imports System.Runtime.InteropServices

<Guid("7A76A862-88B2-4FA6-8893-F54C285EE8C8")> _
Public Enum enuBadTicksFilter
    ' cancel all the filter
    enuNone = 1

    ' Default filter used by most of the providers that send us bad tickets
    enuDefault = 2

    ' Special Yahoo/vwd end of day filter for VT7.
    enuVT7 = 3

    ' special filter on yahoo
    enuOT2008 = 4

End Enum
