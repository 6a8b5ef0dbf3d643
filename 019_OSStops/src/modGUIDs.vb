' Holds the fixed GUID strings that identify the assembly, the stops library class and its
' interface for COM registration.
Option Explicit On

Module modGUIDs
    '-----------------------------------------------------
    'CLSIDs
    '-----------------------------------------------------
    Friend Const ASSEMBLY_GUID = "C8FAAB9A-0809-46B3-9FBB-CB07F01C0BC4"
    Friend Const CStopsLibClassId = "1B4FAB2A-F9E0-40C1-985B-3FCE49A89BF8"
    Friend Const CStopsLibInterfaceId = "EF0C6C99-452B-4D5F-95C9-B17D3BBFFA05"
End Module
