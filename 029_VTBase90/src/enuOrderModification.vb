''' <summary>
''' Outcomes of an order change: 0 is success and each positive value names a failure.
''' </summary>
<System.Runtime.InteropServices.Guid("3AFFCA1C-9F7E-4983-90C6-D5B68151EBFD")> _
Public Enum enuOrderModification
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError = 1
    enuOrderModificationAlreadyExecuted = 2
    enuOrderModificationUnknownOrder = 3
End Enum
