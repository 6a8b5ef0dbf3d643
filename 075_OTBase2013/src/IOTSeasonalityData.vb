' Declares seasonality data that exposes a single read-only Commodity string.
Imports System
Imports System.Runtime.InteropServices

<Guid("FB031F1A-E27B-4A7D-A975-5F54CF729178")> Public Interface IOTSeasonalityData

#Region "Properties"
    ReadOnly Property Commodity() As String


#End Region
End Interface
