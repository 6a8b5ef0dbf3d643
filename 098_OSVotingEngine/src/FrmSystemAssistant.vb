Imports EldeLin

''' <summary>
''' The assistant of a block's item (a system, filter, stop or the block itself): its name, and
''' a text made of the heading, the description, the parameters in use and the backtest results.
''' Systems (bSystem) also show their class.
''' </summary>
Friend Class FrmSystemAssistant
    Inherits EldeLin.frmBase

    Public Sub New(ByVal sTitle As String, ByVal oPicture As Image, ByVal sName As String, ByVal sHeader As String, _
            ByVal sDescription As String, ByVal sParameters As String, ByVal sStatistics As String, _
            ByVal bSystem As Boolean, ByVal nClass As enuSystemClass)

        InitializeComponent()

        Dim sText As String = ""
        Dim sPart As String

        Me.Text = sTitle
        lblName.Text = sName
        If oPicture IsNot Nothing Then
            picSystem.Image = oPicture
        Else
            picSystem.Visible = False
        End If
        ' The class name without its enum prefix, e.g. "Oscillator".
        lblClass.Text = TL("Class: %1", [Enum].GetName(GetType(enuSystemClass), nClass).Replace("enuSystemClass", ""))
        lblClass.Visible = bSystem

        ' Each non-empty part is a paragraph of its own.
        For Each sPart In New String() {sHeader, sDescription, sParameters, sStatistics}
            If Len(sPart) > 0 Then
                sText = sText & sPart.TrimEnd(ControlChars.Cr, ControlChars.Lf) & vbCrLf & vbCrLf
            End If
        Next
        txtAssistant.Text = sText

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
    End Sub

End Class
