' Background-task event codes 1 to 3; 0 matches no member.
Option Explicit On
Option Strict On
Public Enum enuBackgroundTasksEvents
    enuTODOEventOnInitNew = 1
    enuTODOEventOnOpen = 2
    enuTODOEventOnConnect = 3
End Enum
