' Read-only access to a commodity's seasonal series as a Single array and its record count.
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("FA06FF01-2C13-4772-A581-EB3C30793ACA")> _
Public Interface IOTSeasonalityData
    ' contract
    ' get the contract data
    ReadOnly Property Commodity() As String
    ReadOnly Property Data() As Single()
    ReadOnly Property NumRecs() As Integer
End Interface
