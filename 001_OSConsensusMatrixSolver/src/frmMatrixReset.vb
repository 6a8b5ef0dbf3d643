' Presents a modal reset dialog with three checkboxes: trained matrices, data mining statistics
' and data samples. The caller first calls Initialize with which of these exist, which disables
' and relabels the boxes for absent data. On OK the dialog builds a confirmation sentence from the
' checked boxes and sets DialogResult to OK only if the user answers Yes. Afterwards the caller
' reads the checkbox states through GetValues. Checking mining statistics forces the matrices box
' on and locks it.
Option Strict Off
Option Explicit On

Imports EldeLin

Public Class frmMatrixReset
	
    Private mbMatrix As Boolean
    Private mbMining As Boolean
    Private mbSamples As Boolean

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNative As String = String.Empty
        Dim bMatrix As Boolean
        Dim bMining As Boolean
        Dim bSamples As Boolean
        Dim sMsg As String

        Try
            bMatrix = chkResetMatrices.Checked
            bMining = chkResetMining.Checked
            bSamples = chkResetSamples.Checked

            ' If nothing is checked, the form closes without setting DialogResult to OK, so the
            ' caller gets no reset request.
            If bMatrix = False And bMining = False And bSamples = False Then
                Me.Close()
                Exit Sub
            End If

            ' Joins the checked items into one English list. All three give "trained matrices,
            ' data mining statistics and data samples". Matrices with samples gives "trained
            ' matrices and data samples".
            If bMatrix = True Then
                sMsg = TL("trained matrices")
                If bMining = True And bSamples = True Then
                    sMsg = sMsg & TL(", ")
                ElseIf bMining = True Or bSamples = True Then
                    sMsg = sMsg & TL(" and ")
                End If
            End If

            If bMining = True Then
                sMsg = sMsg & TL("data mining statistics")
                If bSamples = True Then
                    sMsg = sMsg & TL(" and ")
                End If
            End If

            If bSamples = True Then
                sMsg = sMsg & TL("data samples")
            End If

            ' Answering No leaves the dialog open so the selection can be changed.
            If MsgBox(TL("You are about to delete the ") & sMsg & TL(". Are you sure?"), MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, True)
        End Try
    End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNative As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, True)
        End Try
	End Sub
	
	Private Sub chkResetMining_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkResetMining.CheckedChanged
		
        Dim sNative As String = String.Empty

        Try
            ' When no trained matrices exist, Initialize has already disabled the matrices box, so
            ' no coupling is applied.
            If mbMatrix = False Then Exit Sub

            ' Resetting mining statistics also requires resetting the matrices, so checking mining
            ' forces matrices on.
            If chkResetMining.Checked Then
                chkResetMatrices.Checked = True
            End If

            ' Locks the matrices box while mining is checked and unlocks it once mining is
            ' unchecked. The matrices box then keeps its checked state.
            chkResetMatrices.Enabled = Not chkResetMining.Checked
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, True)
        End Try
	End Sub

	''' <summary>
	''' Must be called before the form is shown. Each False argument relabels its box and disables
	''' it, so that category cannot be selected.
	''' </summary>
	Public Sub Initialize(ByVal bMatrix As Boolean, ByVal bStats As Boolean, ByVal bSamples As Boolean)
		
        Dim sNative As String = String.Empty

        Try
            mbMatrix = bMatrix
            mbMining = bStats
            mbSamples = bSamples

            If bMatrix = False Then
                chkResetMatrices.Text = TL("No trained matrices")
                chkResetMatrices.Enabled = False
            End If

            If bStats = False Then
                chkResetMining.Text = TL("No data mining statistics")
                chkResetMining.Enabled = False
            End If

            If bSamples = False Then
                chkResetSamples.Text = TL("No data samples")
                chkResetSamples.Enabled = False
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
	End Sub
	
	''' <summary>
	''' Returns the final checkbox states through the ByRef arguments. It is meant to be read once
	''' the dialog has returned OK.
	''' </summary>
	Public Sub GetValues(ByRef bDeleteMatrix As Boolean, ByRef bDeleteMining As Boolean, ByRef bDeleteSamples As Boolean)
		
        Dim sNative As String = String.Empty

        Try
            bDeleteMatrix = chkResetMatrices.Checked
            bDeleteMining = chkResetMining.Checked
            bDeleteSamples = chkResetSamples.Checked
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
	End Sub
End Class
