''' <summary>
''' Confirmation sources 0 to 4; a default zero selects the time-frame choice.
''' </summary>
<System.Runtime.InteropServices.Guid("3EFDEDED-F141-4B4E-B645-17EA421E4D52")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
End Enum
