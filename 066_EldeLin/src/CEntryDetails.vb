''' <summary>
''' The details of one position entry kept during an equity back test (CEquityRunDetails
''' .aoEntryDetails). ToBinary of the run details writes no entry records, so a stored record
''' carries no fields and FromBinary reads none.
''' </summary>
<System.Runtime.InteropServices.Guid(CEntryDetails_GUID)> _
Public Class CEntryDetails

    Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
    End Sub

End Class
