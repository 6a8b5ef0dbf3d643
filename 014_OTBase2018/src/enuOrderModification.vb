''' <summary>
''' Results of an order change, where zero means success and each nonzero value names why it failed.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("FF347E6E-F054-4831-8768-6710A6AF8873")> _
Public Enum enuOrderModification
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError = 1
    enuOrderModificationAlreadyExecuted = 2
    enuOrderModificationUnknownOrder = 3
End Enum
'enuOrderModification
