' Declares an empty form class that takes all of its behaviour from frmBase.
Option Explicit On


Friend Class FrmBlockConfirmationProbe
    Inherits EldeLin.frmBase

End Class
