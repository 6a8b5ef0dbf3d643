Public Class frmAbout
    Inherits EldeLin.frmBase

    Public Sub Display(ByVal sEdition As String)
        Dim sError As String = String.Empty

        Try
            ' A release type outside these five cases leaves the label with whatever text it
            ' already had.
            Select Case goGlobals.RELEASE_TYPE
                Case EldeLin.enuReleaseType.ALPHARELEASE
                    ' In VB, subtraction binds tighter than &, so the build offset is taken off
                    ' before the text is joined: a BUILD_NUMBER of 1250 with a BUILD_OFFSET of
                    ' 1200 displays as "Alpha 50 (" plus the revision plus ")".
                    Me.lblReleaseNum.Text = "Alpha " & goGlobals.BUILD_NUMBER - goGlobals.BUILD_OFFSET & " (" & goGlobals.REVISION & ")"
                Case EldeLin.enuReleaseType.BETARELEASE
                    Me.lblReleaseNum.Text = "Beta " & goGlobals.BUILD_NUMBER - goGlobals.BUILD_OFFSET & " (" & goGlobals.REVISION & ")"
                Case EldeLin.enuReleaseType.AUTOBUILD
                    Me.lblReleaseNum.Text = "AUTOBUILD " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
                Case EldeLin.enuReleaseType.PRERELEASE
                    Me.lblReleaseNum.Text = "Pre-Release " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
                Case EldeLin.enuReleaseType.OFFICIALRELEASE
                    Me.lblReleaseNum.Text = "Release " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
            End Select

            Me.Text = EldeLin.modLocalize.TL("About %1", "CysaTro")
            Me.lblProductName.Text = "CysaTro"
            Me.lblEdition.Text = sEdition
            ' The year comes from the current system clock each time the box is shown, not from
            ' the build.
            Me.lblCopyright.Text = "Copyright" & Chr(169) & " " & Now.Year & "  Sample Vendor, Inc." & vbCrLf & "All Rights Reserved."

            Me.ShowDialog()
            ' Runs only after ShowDialog returns, so the form cannot be shown again afterwards.
            Me.Dispose()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    Protected Overrides Sub TranslateForm()

        Me.Text = EldeLin.modLocalize.TL("About %1", Application.ProductName)

        Me.cmdOK.Text = EldeLin.modLocalize.TL("&OK")

    End Sub

End Class
