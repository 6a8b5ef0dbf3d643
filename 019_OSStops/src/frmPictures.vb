Option Explicit On

''' <summary>
''' The hidden form that holds the stops' pictures; modStops keeps one (gofrmPictures), and stop
''' libraries hand a picture's Image to InitializeDisplaySettings. The picture boxes are given no
''' image, so each Image is Nothing.
''' </summary>
Public Class frmPictures
    Inherits System.Windows.Forms.Form

    Public WithEvents picEights As New System.Windows.Forms.PictureBox
    Public WithEvents picBreakEven As New System.Windows.Forms.PictureBox
    Public WithEvents picTrailingProfit As New System.Windows.Forms.PictureBox

    Public Sub New()
        MyBase.New()
        Controls.AddRange(New System.Windows.Forms.Control() {picEights, picBreakEven, picTrailingProfit})
    End Sub
End Class
