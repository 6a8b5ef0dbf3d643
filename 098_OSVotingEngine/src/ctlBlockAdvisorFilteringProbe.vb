''' <summary>
''' Fills a read-only probe panel that shows how the advisor cutoff applied at one record. It looks
''' up the advisor value for record nRec from the long or short signal arrays built by
''' CVotingSignals.TypeTrack. It then describes the cutoff mode in the label and appends that value
''' as the actual one. For a long or short signal it also loads a matching icon from the resource
''' assembly.
''' </summary>
Friend Class ctlBlockAdvisorFilteringProbe
    Inherits EldeLin.ctlBase

#Region "Control Setup"

    Protected Overrides Sub TranslateForm()

        ' Labels and other Controls
        fraAdvisorCutoff.Text = EldeLin.modLocalize.TL("Advisor Cutoff")

    End Sub

    Friend Sub SetupVoteProbe(ByVal oDP As EldeLin.CNSDPBase, _
            ByVal oSignals As EldeLin.CVotingSignalsBase, _
            ByVal nRec As Integer, _
            ByVal nOptMethod As EldeLin.enuCalculationType, _
            ByVal nMinAdvisor As Integer, _
            ByVal fMinOptAdvisor As Single, _
            ByVal nCutoffType As CBlockAdvisorFiltering.enuCutoffType)

        Dim oKeys As OSVotingEngineResource.VotingEngineResource
        Dim nAdvisor As Integer
        Dim nLongSignals() As Integer
        Dim nShortSignals() As Integer
        Dim oSigType As CVotingSignals.TypeTrack
        Dim oStream As System.IO.Stream
        Dim enuSigSign As OSUtility.modSignals.enuSigSign
        Dim oPeriod As New OSUtility.CPeriod(oDP.Periodicity, oDP.Compression)

        ' Integer.MinValue is the marker meaning "no advisor value found". The label gets an
        ' actual value only when nAdvisor differs from it.
        nAdvisor = Integer.MinValue
        enuSigSign = OSUtility.modSignals.enuSigSign.enuNone

        'get long and short signals 
        oSigType = New CVotingSignals.TypeTrack( _
                    oSignals, _
                    oPeriod, _
                    nLongSignals, _
                    nShortSignals)

        ' optimization path
        enuSigSign = oSigType.Item(nRec)
        If OSUtility.modSignals.enuSigSign.enuLong = enuSigSign Then
            nAdvisor = nLongSignals(nRec)
        ElseIf OSUtility.modSignals.enuSigSign.enuShort = enuSigSign Then
            nAdvisor = nShortSignals(nRec)
        Else
            ' With no signal sign, the long value is used unless it is 0. For example, long 0 and
            ' short 7 gives 7.
            nAdvisor = nLongSignals(nRec)
            If nAdvisor = 0 Then
                nAdvisor = nShortSignals(nRec)
            End If
        End If

        If nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuFixed Then
            lblAdvisorCutoff.Text = "Fixed advisor cutoff : " & nMinAdvisor
        ElseIf nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuAIScore Then
            lblAdvisorCutoff.Text = "AI Score cutoff"
        Else
            lblAdvisorCutoff.Text = "Optimize advisor cutoff using "

            ' An optimization method not listed here adds no name, so the text reads "Optimize
            ' advisor cutoff using : …".
            If nOptMethod = EldeLin.enuCalculationType.enuCalculationTypeAPR Then
                lblAdvisorCutoff.Text &= "APR"
            ElseIf nOptMethod = EldeLin.enuCalculationType.enuCalculationTypeHitRate Then
                lblAdvisorCutoff.Text &= "Hit Rate"
            ElseIf nOptMethod = EldeLin.enuCalculationType.enuCalculationTypeNetProfit Then
                lblAdvisorCutoff.Text &= "Net Profit"
            ElseIf nOptMethod = EldeLin.enuCalculationType.enuCalculationTypeAvgPerTrade Then
                lblAdvisorCutoff.Text &= "Profit per Trade"
            End If
            ' For example, 42.567 is shown as "Optimize advisor cutoff using APR: 42.57".
            lblAdvisorCutoff.Text &= ": " & Math.Round(fMinOptAdvisor, 2)
        End If

        If nAdvisor <> Integer.MinValue Then
            ' For example, a fixed cutoff of 40 with an advisor value of 55 reads "Fixed advisor
            ' cutoff : 40 (55 Actual)".
            lblAdvisorCutoff.Text &= " (" & nAdvisor & " Actual)"
        End If

        ' The icons are embedded resources in the assembly that defines VotingEngineResource,
        ' which is created here only to find that assembly. With no signal sign, the picture is
        ' left unchanged.
        If OSUtility.modSignals.enuSigSign.enuLong = enuSigSign Then
            oKeys = New OSVotingEngineResource.VotingEngineResource
            oStream = oKeys.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
            picAdvisorCutoff.Image = Drawing.Image.FromStream(oStream)
        ElseIf OSUtility.modSignals.enuSigSign.enuShort = enuSigSign Then
            oKeys = New OSVotingEngineResource.VotingEngineResource
            oStream = oKeys.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
            picAdvisorCutoff.Image = Drawing.Image.FromStream(oStream)
        End If

    End Sub
#End Region

End Class
