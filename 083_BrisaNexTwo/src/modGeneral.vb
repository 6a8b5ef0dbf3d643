Module modGeneral
    Public Const VBTRACETXTFILE As String = "MoneyZone2.txt"
    Friend goMouse As EldeLin.INSMouse

#Region "Public Methods"

    ''' <summary>
    ''' Returns False when the zone data cannot be read from nEntryRec.
    ''' </summary>
    Friend Function GetMZLevels(ByVal oDp As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal bPlot As Boolean, _
            ByVal oPlot As EldeLin.CSystemPlotBase, ByVal nEntryRec As Integer, ByVal afParams() As Single, _
            ByRef afMZHigh() As Single, ByRef afMZLow() As Single) As Boolean

        Dim i As Integer
        Dim bBuySellFlag As Boolean
        Dim oMZ As CMoneyZone

        oMZ = New CMoneyZone()
        If oMZ Is Nothing Then
            Debug.Assert(False)
            Return False
        End If

        'note that the zone parameters must be set their proper (non-optimizing) values before creating the zone file data:
        With oMZ
            ' afParams must hold at least seven values: indexes 0 to 3 copy straight across, and
            ' index 6 feeds parameter 4.
            For i = 0 To 3
                .ParameterValue(i) = afParams(i)
            Next
            ' The last parameter is the scale factor, so a level of 0.42 comes back as 42.
            .ParameterValue(.NumParameters - 1) = 100     'zone levels always show as 100x their value
            .ParameterValue(4) = afParams(6)
        End With

        If Not oMZ.GetEntryFilterDataWithStartRec(oDp, nEntryRec, oIndicators, afMZHigh, afMZLow, bBuySellFlag) Then
            Return False
        End If

        oMZ = Nothing

        Return True
    End Function

#End Region

End Module
