Option Explicit On

''' <summary>
''' The hidden form that holds the stops' pictures; modStops keeps one (gofrmPictures).
''' </summary>
Public Class frmPictures
    Inherits System.Windows.Forms.Form
End Class
