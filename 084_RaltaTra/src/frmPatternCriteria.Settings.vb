' Copies the dialog's controls into the caller's ByRef arguments; a blank timeframe or non-numeric
' bars-back leaves the caller's value untouched.
Partial Friend Class frmPatternCriteria
    ''' <summary>
    ''' What the dialog holds when it closes: the timeframe picked, the direction, the strength (the weakest level
    ''' checked), the bars back and the patterns enabled (with their sub-pattern settings).
    ''' </summary>
    Friend Sub GetSettings(ByRef oTimeframe As OSUtility.CPeriod, ByRef nDirection As EldeLin.CysaTro.enuMSDirection, _
                           ByRef nStrength As EldeLin.enuPatternPower, ByRef nTerm As EldeLin.CysaTro.enuMSTerm, _
                           ByRef nBarsBack As Short, ByRef atPatterns() As CPatternSettings)
        ' The combo index is used directly on moTimeframes, so the combo items must stay in the
        ' same order as that list.
        If cmbTimeframe.SelectedIndex >= 0 Then oTimeframe = moTimeframes.Item(cmbTimeframe.SelectedIndex)
        nDirection = CType(IIf(optDirectionShort.Checked, EldeLin.CysaTro.enuMSDirection.[Short], EldeLin.CysaTro.enuMSDirection.[Long]), EldeLin.CysaTro.enuMSDirection)
        nStrength = mnPatternPower
        nTerm = EldeLin.CysaTro.enuMSTerm.enuNone
        If chkShort.Checked Then nTerm = nTerm Or EldeLin.CysaTro.enuMSTerm.enuShort
        If chkMedium.Checked Then nTerm = nTerm Or EldeLin.CysaTro.enuMSTerm.enuMedium
        If chkLong.Checked Then nTerm = nTerm Or EldeLin.CysaTro.enuMSTerm.enuLong
        ' Checked terms combine with Or, for example short and long give enuShort Or enuLong, and
        ' none checked gives enuAll rather than enuNone.
        If nTerm = EldeLin.CysaTro.enuMSTerm.enuNone Then nTerm = EldeLin.CysaTro.enuMSTerm.enuAll
        ' A number outside the Short range makes CShort throw.
        If IsNumeric(txtBarsBack.Text) Then nBarsBack = CShort(txtBarsBack.Text)
        Dim colEnabled As New List(Of CPatternSettings)
        ' Only enabled patterns are returned, in their stored order; with no list the result is an
        ' empty array, not Nothing.
        If matPatterns IsNot Nothing Then
            For Each oPattern As CPatternSettings In matPatterns
                If oPattern.bEnabled Then colEnabled.Add(oPattern)
            Next
        End If
        atPatterns = colEnabled.ToArray()
    End Sub
End Class
