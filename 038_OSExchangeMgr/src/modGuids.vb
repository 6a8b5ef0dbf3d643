' Holds the fixed GUID strings for COM registration: one for the assembly, plus a class ID and
' interface ID pair for each of CExchangeMgrLib and CTradePeriodMgr.
Option Strict Off
Option Explicit On

Friend Module modGuids

    Friend Const ASSEMBLY_GUID As String = "9A9132C3-1959-44FB-8677-28435C2F095A"                       'STEX-16102

    Friend Const CExchangeMgrLibClassId As String = "D04192E6-937B-46AD-943A-841ED1915AAD"              'STEX-16102
    Friend Const CExchangeMgrLibInterfaceId As String = "6B8EBDBE-8F38-43F5-9AD0-2746B184A214"           'STEX-16102

    Friend Const CTradePeriodMgrClassId As String = "B6A02E04-E6F6-47F2-8B9D-9514DC55335B"               'STEX-16102
    Friend Const CTradePeriodMgrInterfaceId As String = "87303512-92B2-4915-9641-27B5CDE235BA"          'STEX-16102
End Module
