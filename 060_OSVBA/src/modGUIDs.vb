' Fixed GUID strings, written without braces, for the assembly and for the testing and IDE class,
' interface and event identities. Being constants, they are compiled into every use, so changing
' one changes that identity everywhere it is used.
Option Explicit On

Module modGUIDs

    ' Assembly GUID
    Friend Const ASSEMBLY_GUID As String = "EC96C4DC-EA40-4D74-A19C-09ACEAE0F020"


    ' CTestingClassID
    Friend Const CTestingClassId As String = "817834BB-5168-4D8F-8571-639769D70952"
    Friend Const CTestingInterfaceId As String = "0AF7B36A-5AB5-4311-801E-627AE5E4F1D9"


    '-- IDE ------------------------------------------------------------------------
    Friend Const CIDEClassID As String = "8ACD09A8-0637-4511-B981-A87D3601782E"
    Friend Const CIDEInterfaceID As String = "88E0F746-54F9-47D9-89C5-7FAD352FD703"
    Friend Const CIDEEventID As String = "BC46EE3D-0AED-4CC4-9C8A-B11D5914DAE1"


End Module
