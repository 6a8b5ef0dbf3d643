' Shows one record's ARM2 R3 vote in a probe panel, built the same way as the R2 probe.
' SetupVoteProbe looks up the record's signal sign among the voting tracks. It takes the caption
' from the knowledge-base output or from the voted and found signs, and the icon from the found
' sign.
Option Strict On
Option Explicit On

Imports EldeLin.modCommon

Friend Class ctlBlockARM2R3Probe
    Inherits EldeLin.ctlBase

    Protected Overrides Sub TranslateForm()
        fraArm2R3.Text = EldeLin.modLocalize.TL("Arm2 R3")
    End Sub

    Friend Sub SetupVoteProbe(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nRec As Integer, ByVal tARM2Output As CARM2KB.ARM2_KBOutput, ByVal nVotedSignal As OSUtility.modSignals.enuSigSign)
        Dim oPeriod As New OSUtility.CPeriod(oDP.Periodicity, oDP.Compression)
        Dim nSigSign As OSUtility.modSignals.enuSigSign = OSUtility.modSignals.enuSigSign.enuNone
        Dim oTracks As New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)
        ' Keeps the sign of the last track on nRec whose sign is nonzero, and stops at the first
        ' later record, which assumes the tracks ascend by record. nSigSign stays enuNone if nRec
        ' has no signed track.
        For nTrack As Integer = 0 To oTracks.nNumSignals - 1
            If oTracks.anRec(nTrack) = nRec And CBool(OSUtility.modSignals.SigSign(oTracks.anSig(nTrack))) Then
                nSigSign = OSUtility.modSignals.SigSign(oTracks.anSig(nTrack))
            ElseIf oTracks.anRec(nTrack) > nRec Then
                Exit For
            End If
        Next

        If tARM2Output IsNot Nothing Then
            lblArm2R3.Text = tARM2Output.skbInfo
        Else
            ' Without output, the caption is set only when no sign was found. It reads "No
            ' signal." if nothing was voted either, and the no-match text if something was.
            ' Otherwise it keeps its earlier text.
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuNone And nSigSign = OSUtility.modSignals.enuSigSign.enuNone Then
                lblArm2R3.Text = "No signal."
            ElseIf CBool(nVotedSignal) And nSigSign = 0 Then
                lblArm2R3.Text = "Unable to find a knowledgebase match."
            End If
        End If

        If nSigSign = OSUtility.modSignals.enuSigSign.enuLong Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
            picARM2R3.Image = System.Drawing.Image.FromStream(oStream)
        ElseIf nSigSign = OSUtility.modSignals.enuSigSign.enuShort Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
            picARM2R3.Image = System.Drawing.Image.FromStream(oStream)
        ElseIf CBool(nVotedSignal) Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
            picARM2R3.Image = System.Drawing.Image.FromStream(oStream)
        End If
    End Sub
End Class
