' Asks the user which trained data of a GA Signals block to delete, and reports the choice.
' Initialize receives which data exist and disables the box of any that is missing, giving it a
' caption that says so. TranslateForm then gives the "Delete" caption only to boxes whose data
' exist. The OK button asks for confirmation and sets an OK result only on Yes; the caller then
' reads both boxes through GetValues. With no box ticked, OK closes the dialog without an OK
' result.
Imports EldeLin

''' <summary>
''' Asks which trained data of a GA Signals block to delete: the knowledge bases and/or the data
''' samples. The GA counterpart of the consensus block's reset dialog.
''' </summary>
Friend Class frmGAReset
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Whether the block has knowledge bases and data samples. These are kept from Initialize so
    ''' that TranslateForm does not overwrite the caption of a disabled box.
    ''' </summary>
    Private mbKBs As Boolean
    Private mbSamples As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Initialize(ByVal bKBs As Boolean, ByVal bSamples As Boolean)
        Dim sNative As String = String.Empty
        Try
            mbKBs = bKBs
            mbSamples = bSamples

            If bKBs = False Then
                chkResetKBs.Text = TL("No knowledge bases")
                chkResetKBs.Enabled = False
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
    ''' Reads the boxes as they were left; the caller checks for an OK result first.
    ''' </summary>
    Public Sub GetValues(ByRef bDeleteKBs As Boolean, ByRef bDeleteSamples As Boolean)
        Dim sNative As String = String.Empty
        Try
            bDeleteKBs = chkResetKBs.Checked
            bDeleteSamples = chkResetSamples.Checked
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNative As String = String.Empty
        Dim sMsg As String = ""
        Try
            ' With nothing selected, the dialog closes without asking and without OK.
            If Not chkResetKBs.Checked And Not chkResetSamples.Checked Then
                Me.Close()
                Exit Sub
            End If

            ' Builds the object of the question from the ticked boxes: both ticked gives
            ' "knowledge bases and data samples", only the second gives "data samples". Each piece
            ' goes through TL, so the joined phrase is in the user's language.
            If chkResetKBs.Checked Then sMsg = TL("knowledge bases")
            If chkResetKBs.Checked And chkResetSamples.Checked Then sMsg = sMsg & TL(" and ")
            If chkResetSamples.Checked Then sMsg = sMsg & TL("data samples")

            ' Answering No leaves the dialog open with the boxes as they are, so the user can
            ' change them or cancel.
            If MsgBox(TL("You are about to delete the %1. Are you sure?", sMsg), MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes with no result set, which a caller of ShowDialog sees as Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Reset GA Signals")
        If mbKBs Then chkResetKBs.Text = TL("Delete Knowledge Bases")
        If mbSamples Then chkResetSamples.Text = TL("Delete Data Samples")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

End Class
