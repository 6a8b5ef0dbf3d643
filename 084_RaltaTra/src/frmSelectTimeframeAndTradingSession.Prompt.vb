' Prefills the dialog from the ByRef arguments, shows it modally, and writes back to those
' arguments only when the user presses OK.
Partial Public Class frmSelectTimeframeAndTradingSession
    ''' <summary>
    ''' Asks for a timeframe (of the list given) and a trading session; True with the choice when the user presses OK.
    ''' </summary>
    Public Shared Function GetTimeframeAndTradingSession(ByVal oTimeframes As IList(Of OSUtility.CPeriod), ByRef oTimeframe As OSUtility.CPeriod, _
                                                         ByRef nTradingSession As EldeLin.enuTradingSession, ByRef bUseCurrentSessionOnly As Boolean) As Boolean
        Using oForm As New frmSelectTimeframeAndTradingSession
            With oForm
                .cmbTimeframe.Items.Clear()
                For i As Integer = 0 To oTimeframes.Count - 1
                    .cmbTimeframe.Items.Add(oTimeframes(i).DescriptionTL)
                    ' Matching is by periodicity and compression rather than by reference, and a
                    ' later duplicate overrides an earlier one.
                    If oTimeframe IsNot Nothing AndAlso oTimeframe.Periodicity = oTimeframes(i).Periodicity AndAlso oTimeframe.Compression = oTimeframes(i).Compression Then .cmbTimeframe.SelectedIndex = i
                Next
                ' When nothing matches, for example when oTimeframe is Nothing, the first
                ' timeframe is preselected.
                If .cmbTimeframe.SelectedIndex < 0 AndAlso .cmbTimeframe.Items.Count > 0 Then .cmbTimeframe.SelectedIndex = 0
                .optPreMarket.Checked = (nTradingSession = EldeLin.enuTradingSession.enuPreMarket)
                .optPostMarket.Checked = (nTradingSession = EldeLin.enuTradingSession.enuPostMarket)
                ' Any session value other than pre- or post-market preselects RTH.
                .optRTH.Checked = Not (.optPreMarket.Checked OrElse .optPostMarket.Checked)
                .chkCurrentSessionOnly.Checked = bUseCurrentSessionOnly
                ' Cancel, or an empty timeframe list, returns False and leaves every ByRef
                ' argument unchanged.
                If .ShowDialog() <> DialogResult.OK OrElse .cmbTimeframe.SelectedIndex < 0 Then Return False
                oTimeframe = oTimeframes(.cmbTimeframe.SelectedIndex)
                If .optPreMarket.Checked Then
                    nTradingSession = EldeLin.enuTradingSession.enuPreMarket
                ElseIf .optPostMarket.Checked Then
                    nTradingSession = EldeLin.enuTradingSession.enuPostMarket
                Else
                    nTradingSession = EldeLin.enuTradingSession.enuRTH
                End If
                ' Current-session-only is forced False unless RTH is chosen, so pre-market with
                ' the box checked gives False.
                bUseCurrentSessionOnly = .chkCurrentSessionOnly.Checked AndAlso .optRTH.Checked
                Return True
            End With
        End Using
    End Function
End Class
