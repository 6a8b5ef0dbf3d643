' Adds three text box fields to the partial form class; WithEvents allows their handlers to bind
' through Handles clauses.
Option Strict Off
Option Explicit On

Imports EldeLin

Partial Friend Class frmBlockGASignals
	Inherits frmBase

	Public WithEvents txtConsecutiveBars As System.Windows.Forms.TextBox
	Public WithEvents txtLastDate As System.Windows.Forms.TextBox
	Public WithEvents txtMaxGenes As System.Windows.Forms.TextBox
End Class
