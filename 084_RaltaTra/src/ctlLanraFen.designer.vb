<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlLanraFen
	Inherits EldeLin.ctlVB6UserControlBase
#Region "Windows Form Designer generated code "
	Friend WithEvents mnuList_Export As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_MoveSeparator As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_SaveSymbolsAs As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_ConvertToStatic As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_ConvertToGroup As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFolder_AddGroupList As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_SaveAsSeparator As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_ImportSeparator As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_RestoreListsManual As System.Windows.Forms.MenuItem
	Friend WithEvents mnuList_RestoreListsAuto As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFolder_RestoreListsManual As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFolder_RestoreListsAuto As System.Windows.Forms.MenuItem
#End Region
End Class
