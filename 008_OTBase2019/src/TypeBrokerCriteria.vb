Imports System.Runtime.InteropServices

<Guid("37AB92C8-1685-46D1-8B0C-B03F5C38CCD2")> _
Public Structure TypeBrokerCriteria
    Public daStart As Date              ' starting date for broker history inquiries
    Public daEnd As Date                ' ending date for broker history inquiries
    ''' <summary>
    ''' Defaults to enuBrokerServiceOrder, value 0, when the structure is left unset.
    ''' </summary>
    Public nService As enuBrokerService  ' criteria for broker service inquiries: tells if is Order, Prices or both
End Structure
