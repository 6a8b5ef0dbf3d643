' Shows one record's ARM2 R2 vote in a probe panel. SetupVoteProbe looks up the signal sign stored
' for the record among the voting signal tracks, then sets a caption and an icon from that sign,
' the knowledge-base output and the voted signal. TranslateForm localizes the frame caption.
Option Strict On
Option Explicit On

Imports EldeLin.modCommon

Friend Class ctlBlockARM2R2Probe
    Inherits EldeLin.ctlBase

    Friend Sub SetupVoteProbe(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nRec As Integer, ByVal tARM2Output As CARM2KB.ARM2_KBOutput, ByVal nVotedSignal As OSUtility.modSignals.enuSigSign)
        Dim oPeriod As New OSUtility.CPeriod(oDP.Periodicity, oDP.Compression)
        Dim nSigSign As OSUtility.modSignals.enuSigSign = OSUtility.modSignals.enuSigSign.enuNone
        Dim oTracks As New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)
        ' The last track on nRec with a nonzero sign wins. The loop stops at the first track past
        ' nRec, so it relies on the tracks being sorted by ascending record.
        For nTrack As Integer = 0 To oTracks.nNumSignals - 1
            If oTracks.anRec(nTrack) = nRec And CBool(OSUtility.modSignals.SigSign(oTracks.anSig(nTrack))) Then
                nSigSign = OSUtility.modSignals.SigSign(oTracks.anSig(nTrack))
            ElseIf oTracks.anRec(nTrack) > nRec Then
                Exit For
            End If
        Next

        If tARM2Output IsNot Nothing Then
            lblArm2R2.Text = tARM2Output.skbInfo
        Else
            ' With no knowledge-base output, there are three cases. If neither a voted nor a found
            ' signal exists, the caption reads "No signal.". If there is a voted signal but no
            ' found one, it shows the no-match text. If a signal was found but none was voted, the
            ' caption is left as it was.
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuNone And nSigSign = OSUtility.modSignals.enuSigSign.enuNone Then
                lblArm2R2.Text = "No signal."
            ElseIf CBool(nVotedSignal) And nSigSign = 0 Then
                lblArm2R2.Text = "Unable to find a knowledgebase match."
            End If
        End If

        ' The icon follows the found sign first. The X icon marks a voted signal with no found
        ' sign: for example, a voted long with no signed track on nRec gives X. With neither, the
        ' image is left unchanged.
        If nSigSign = OSUtility.modSignals.enuSigSign.enuLong Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
            picArm2R2.Image = System.Drawing.Image.FromStream(oStream)
        ElseIf nSigSign = OSUtility.modSignals.enuSigSign.enuShort Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
            picArm2R2.Image = System.Drawing.Image.FromStream(oStream)
        ElseIf CBool(nVotedSignal) Then
            Dim oRes As New OSVotingEngineResource.VotingEngineResource
            Dim oStream As IO.Stream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
            picArm2R2.Image = System.Drawing.Image.FromStream(oStream)
        End If
    End Sub

    Protected Overrides Sub TranslateForm()
        fraArm2R2.Text = EldeLin.modLocalize.TL("Arm2 R2")
    End Sub
End Class
