''' <summary>
''' The base of the suite's user controls, the UserControl twin of frmBase: on Load it runs
''' InitializeNSComponents, then TranslateForm, which subclasses override.
''' </summary>
<System.Runtime.InteropServices.Guid(ctlBase_GUID)> _
Public Class ctlBase
    Inherits UserControl

    Protected Overridable Sub InitializeNSComponents()

    End Sub

    Protected Overridable Sub TranslateForm()
        ' should translate your control
    End Sub

    ''' <summary>
    ''' Takes the place of oControl, the hidden label the host form lays out for the control: its
    ''' parent, anchor, size, location and dock.
    ''' </summary>
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        Parent = oControl.Parent
        Anchor = oControl.Anchor
        Size = oControl.Size
        Location = oControl.Location
        Dock = oControl.Dock
    End Sub

    Private Sub ctlBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeNSComponents()
        TranslateForm()
    End Sub

End Class
