namespace RenveDor
{
	partial class frmLanraFen
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.ContextMenuStrip mnuHelp;
		private System.Windows.Forms.ToolStrip tbMain;
		private System.Windows.Forms.ToolStripSplitButton tbChart;
		private System.Windows.Forms.StatusStrip statusBar;
		private System.Windows.Forms.ToolStripStatusLabel Status;
		private System.Windows.Forms.ToolStripProgressBar Progress;
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		private System.Windows.Forms.ToolStripDropDownButton tbHelp;
		private System.Windows.Forms.ToolStripMenuItem mnuHelpManual;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem mnuHelpAbout;
		private System.Windows.Forms.SplitContainer splitGridScans;
		private System.Windows.Forms.ToolStripMenuItem tbNoExternalCharting;
		private System.Windows.Forms.Timer tmrCheckConnection;
		private System.Windows.Forms.ToolStripButton tbAutoSyncLists;
		private System.Windows.Forms.ToolStripSplitButton tbExport;
		private System.Windows.Forms.ToolStripButton tbSettings;
		private System.Windows.Forms.ComboBox cmbSymbolList;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.GroupBox groupBox5;
		private System.Windows.Forms.GroupBox groupBox4;
		private System.Windows.Forms.GroupBox grpBox3;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.ToolStripMenuItem tbChartOT;
		private System.Windows.Forms.ToolStripMenuItem tbChartVT;
		private RaltaTra.ctlLanraFen ctlLanraFen;
		private System.Windows.Forms.TabControl tabMain;
		private System.Windows.Forms.TabPage tabScans;
		private System.Windows.Forms.TabPage tabCharts;
		private System.Windows.Forms.TabPage tabQuickScan;
		private ctlQuickScan ctlScanCondition5;
		private ctlQuickScan ctlScanCondition4;
		private ctlQuickScan ctlScanCondition3;
		private ctlQuickScan ctlScanCondition2;
		private ctlQuickScan ctlScanCondition1;
		private System.Windows.Forms.ComboBox cmbScanTimeframe;
		private System.Windows.Forms.ComboBox cmbScanList;
		private System.Windows.Forms.Label lblShowScansFor;
		private System.Windows.Forms.Button btnColapse;
		private System.Windows.Forms.Button btnExpand;
		private System.Windows.Forms.CheckBox chkKeepAllSymbols;
		private System.Windows.Forms.CheckBox chkLiquidOnly;
		private System.Windows.Forms.ToolStripStatusLabel ConnectionStatus;
		private System.Windows.Forms.NumericUpDown numUpDownChartColumns;
		private System.Windows.Forms.NumericUpDown numUpDownChartRows;
		private System.Windows.Forms.TextBox txtCurrentChartPage;
		private System.Windows.Forms.Button cmdChartPageGoToBegin;
		private System.Windows.Forms.ImageList imgListChartPagesNavigation;
		private System.Windows.Forms.Button cmdChartPageOnePageRight;
		private System.Windows.Forms.Button cmdChartPageOnePageLeft;
		private System.Windows.Forms.Label lblChartColumns;
		private System.Windows.Forms.Label lblChartRows;
		private System.Windows.Forms.Panel panChartGridRowsCols;
		private System.Windows.Forms.Label lblFirstChartPage;
		private System.Windows.Forms.Label lblNumChartPages;
		private System.Windows.Forms.Button cmdChartPageGoToEnd;
		private System.Windows.Forms.CheckBox chkKeepMostRecentEntry;
		private System.Windows.Forms.ContextMenuStrip mnuGridRightClick;
		private System.Windows.Forms.ToolStripMenuItem mnuCopyToClipboard;
		private System.Windows.Forms.ToolStripMenuItem copyEntireListToClipboardToolStripMenuItem;
		private System.Windows.Forms.SplitContainer splitGridChart;
		private LanraFen.Charting.ctlChart ctlChartPreview;
		private System.Windows.Forms.Label lblSymbolsCount;
		private System.Windows.Forms.CheckBox chkAutoChartPreview;
		private System.Windows.Forms.CheckBox chkChartPreview;
        private System.Windows.Forms.ImageList imgListToolbar;
        private C1.Win.C1TrueDBGrid.C1TrueDBGrid tdbSymbols;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLanraFen));
            LanraFen.Charting.Chart chart1 = new LanraFen.Charting.Chart();
            this.statusBar = new System.Windows.Forms.StatusStrip();
            this.ConnectionStatus = new System.Windows.Forms.ToolStripStatusLabel();
            this.Status = new System.Windows.Forms.ToolStripStatusLabel();
            this.Progress = new System.Windows.Forms.ToolStripProgressBar();
            this.tbMain = new System.Windows.Forms.ToolStrip();
            this.tbChart = new System.Windows.Forms.ToolStripSplitButton();
            this.tbChartOT = new System.Windows.Forms.ToolStripMenuItem();
            this.tbChartVT = new System.Windows.Forms.ToolStripMenuItem();
            this.tbNoExternalCharting = new System.Windows.Forms.ToolStripMenuItem();
            this.tbAutoSyncLists = new System.Windows.Forms.ToolStripButton();
            this.tbExport = new System.Windows.Forms.ToolStripSplitButton();
            this.tbSettings = new System.Windows.Forms.ToolStripButton();
            this.tbHelp = new System.Windows.Forms.ToolStripDropDownButton();
            this.mnuHelp = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuHelpManual = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuHelpAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.splitGridScans = new System.Windows.Forms.SplitContainer();
            this.lblSymbolsCount = new System.Windows.Forms.Label();
            this.chkAutoChartPreview = new System.Windows.Forms.CheckBox();
            this.chkChartPreview = new System.Windows.Forms.CheckBox();
            this.splitGridChart = new System.Windows.Forms.SplitContainer();
            this.tdbSymbols = new C1.Win.C1TrueDBGrid.C1TrueDBGrid();
            this.ctlChartPreview = new LanraFen.Charting.ctlChart();
            this.cmbScanList = new System.Windows.Forms.ComboBox();
            this.chkKeepAllSymbols = new System.Windows.Forms.CheckBox();
            this.btnColapse = new System.Windows.Forms.Button();
            this.btnExpand = new System.Windows.Forms.Button();
            this.chkKeepMostRecentEntry = new System.Windows.Forms.CheckBox();
            this.panChartGridRowsCols = new System.Windows.Forms.Panel();
            this.lblFirstChartPage = new System.Windows.Forms.Label();
            this.lblNumChartPages = new System.Windows.Forms.Label();
            this.cmdChartPageGoToEnd = new System.Windows.Forms.Button();
            this.imgListChartPagesNavigation = new System.Windows.Forms.ImageList(this.components);
            this.cmdChartPageOnePageRight = new System.Windows.Forms.Button();
            this.txtCurrentChartPage = new System.Windows.Forms.TextBox();
            this.cmdChartPageOnePageLeft = new System.Windows.Forms.Button();
            this.cmdChartPageGoToBegin = new System.Windows.Forms.Button();
            this.lblChartColumns = new System.Windows.Forms.Label();
            this.lblChartRows = new System.Windows.Forms.Label();
            this.numUpDownChartColumns = new System.Windows.Forms.NumericUpDown();
            this.numUpDownChartRows = new System.Windows.Forms.NumericUpDown();
            this.chkLiquidOnly = new System.Windows.Forms.CheckBox();
            this.lblShowScansFor = new System.Windows.Forms.Label();
            this.cmbScanTimeframe = new System.Windows.Forms.ComboBox();
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabScans = new System.Windows.Forms.TabPage();
            this.ctlLanraFen = new RaltaTra.ctlLanraFen();
            this.tabCharts = new System.Windows.Forms.TabPage();
            this.tabQuickScan = new System.Windows.Forms.TabPage();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.ctlScanCondition5 = new RenveDor.ctlQuickScan();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.ctlScanCondition4 = new RenveDor.ctlQuickScan();
            this.grpBox3 = new System.Windows.Forms.GroupBox();
            this.ctlScanCondition3 = new RenveDor.ctlQuickScan();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.ctlScanCondition2 = new RenveDor.ctlQuickScan();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.ctlScanCondition1 = new RenveDor.ctlQuickScan();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cmbSymbolList = new System.Windows.Forms.ComboBox();
            this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.tmrCheckConnection = new System.Windows.Forms.Timer(this.components);
            this.mnuGridRightClick = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuCopyToClipboard = new System.Windows.Forms.ToolStripMenuItem();
            this.copyEntireListToClipboardToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.imgListToolbar = new System.Windows.Forms.ImageList(this.components);
            this.statusBar.SuspendLayout();
            this.tbMain.SuspendLayout();
            this.mnuHelp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitGridScans)).BeginInit();
            this.splitGridScans.Panel1.SuspendLayout();
            this.splitGridScans.Panel2.SuspendLayout();
            this.splitGridScans.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitGridChart)).BeginInit();
            this.splitGridChart.Panel1.SuspendLayout();
            this.splitGridChart.Panel2.SuspendLayout();
            this.splitGridChart.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tdbSymbols)).BeginInit();
            this.panChartGridRowsCols.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownChartColumns)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownChartRows)).BeginInit();
            this.tabMain.SuspendLayout();
            this.tabScans.SuspendLayout();
            this.tabQuickScan.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.grpBox3.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.mnuGridRightClick.SuspendLayout();
            this.SuspendLayout();
            // 
            // statusBar
            // 
            this.statusBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ConnectionStatus,
            this.Status,
            this.Progress});
            this.statusBar.Location = new System.Drawing.Point(0, 631);
            this.statusBar.Name = "statusBar";
            this.statusBar.Size = new System.Drawing.Size(1300, 22);
            this.statusBar.TabIndex = 7;
            this.statusBar.Text = "StatusBar";
            // 
            // ConnectionStatus
            // 
            this.ConnectionStatus.AutoSize = false;
            this.ConnectionStatus.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.ConnectionStatus.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust;
            this.ConnectionStatus.Name = "ConnectionStatus";
            this.ConnectionStatus.Size = new System.Drawing.Size(17, 17);
            // 
            // Status
            // 
            this.Status.AutoSize = false;
            this.Status.Name = "Status";
            this.Status.Size = new System.Drawing.Size(450, 17);
            this.Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Progress
            // 
            this.Progress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.Progress.AutoSize = false;
            this.Progress.Name = "Progress";
            this.Progress.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Progress.RightToLeftLayout = true;
            this.Progress.Size = new System.Drawing.Size(200, 16);
            this.Progress.Step = 1;
            this.Progress.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            this.Progress.Visible = false;
            // 
            // tbMain
            // 
            this.tbMain.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.tbMain.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.tbMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbChart,
            this.tbAutoSyncLists,
            this.tbExport,
            this.tbSettings,
            this.tbHelp});
            this.tbMain.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.tbMain.Location = new System.Drawing.Point(0, 0);
            this.tbMain.Name = "tbMain";
            this.tbMain.Size = new System.Drawing.Size(1300, 31);
            this.tbMain.TabIndex = 9;
            this.tbMain.Text = "CysaTro Toolbar";
            // 
            // tbChart
            // 
            this.tbChart.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbChartOT,
            this.tbChartVT,
            this.tbNoExternalCharting});
            this.tbChart.Image = ((System.Drawing.Image)(resources.GetObject("tbChart.Image")));
            this.tbChart.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbChart.Name = "tbChart";
            this.tbChart.Size = new System.Drawing.Size(76, 28);
            this.tbChart.Text = "Chart";
            this.tbChart.ToolTipText = "Chart the selected symbol in external app";
            this.tbChart.ButtonClick += new System.EventHandler(this.tbChart_ButtonClick);
            // 
            // tbChartOT
            // 
            this.tbChartOT.Image = global::RenveDor.Properties.Resources.OTIcon;
            this.tbChartOT.Name = "tbChartOT";
            this.tbChartOT.Size = new System.Drawing.Size(137, 22);
            this.tbChartOT.Tag = "OT";
            this.tbChartOT.Text = "OmniTrader";
            this.tbChartOT.Click += new System.EventHandler(this.tbChartOT_Click);
            // 
            // tbChartVT
            // 
            this.tbChartVT.Image = global::RenveDor.Properties.Resources.VisualTrader;
            this.tbChartVT.Name = "tbChartVT";
            this.tbChartVT.Size = new System.Drawing.Size(137, 22);
            this.tbChartVT.Tag = "VT";
            this.tbChartVT.Text = "VisualTrader";
            this.tbChartVT.Click += new System.EventHandler(this.tbChartVT_Click);
            // 
            // tbNoExternalCharting
            // 
            this.tbNoExternalCharting.Image = global::RenveDor.Properties.Resources.OmniData;
            this.tbNoExternalCharting.Name = "tbNoExternalCharting";
            this.tbNoExternalCharting.Size = new System.Drawing.Size(137, 22);
            this.tbNoExternalCharting.Tag = "None";
            this.tbNoExternalCharting.Text = "None";
            this.tbNoExternalCharting.Click += new System.EventHandler(this.tbNoExternalCharting_Click);
            // 
            // tbAutoSyncLists
            // 
            this.tbAutoSyncLists.CheckOnClick = true;
            this.tbAutoSyncLists.Image = ((System.Drawing.Image)(resources.GetObject("tbAutoSyncLists.Image")));
            this.tbAutoSyncLists.ImageTransparentColor = System.Drawing.Color.White;
            this.tbAutoSyncLists.Name = "tbAutoSyncLists";
            this.tbAutoSyncLists.Size = new System.Drawing.Size(86, 28);
            this.tbAutoSyncLists.Text = "AutoSync";
            this.tbAutoSyncLists.ToolTipText = "Auto sync the lists with external apps as OT and VT";
            this.tbAutoSyncLists.CheckedChanged += new System.EventHandler(this.tbAutoSyncLists_CheckedChanged);
            // 
            // tbExport
            // 
            this.tbExport.Image = ((System.Drawing.Image)(resources.GetObject("tbExport.Image")));
            this.tbExport.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbExport.Name = "tbExport";
            this.tbExport.Size = new System.Drawing.Size(90, 28);
            this.tbExport.Text = "Export...";
            this.tbExport.ToolTipText = "Export the current list";
            this.tbExport.ButtonClick += new System.EventHandler(this.tbExport_ButtonClick);
            // 
            // tbSettings
            // 
            this.tbSettings.Image = ((System.Drawing.Image)(resources.GetObject("tbSettings.Image")));
            this.tbSettings.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbSettings.Name = "tbSettings";
            this.tbSettings.Size = new System.Drawing.Size(77, 28);
            this.tbSettings.Text = "Settings";
            this.tbSettings.ToolTipText = "CysaTro Settings";
            this.tbSettings.Click += new System.EventHandler(this.tbSettings_Click);
            // 
            // tbHelp
            // 
            this.tbHelp.DropDown = this.mnuHelp;
            this.tbHelp.Image = ((System.Drawing.Image)(resources.GetObject("tbHelp.Image")));
            this.tbHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tbHelp.Name = "tbHelp";
            this.tbHelp.Size = new System.Drawing.Size(69, 28);
            this.tbHelp.Text = "Help";
            // 
            // mnuHelp
            // 
            this.mnuHelp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuHelpManual,
            this.toolStripSeparator1,
            this.mnuHelpAbout});
            this.mnuHelp.Name = "mnuHelp";
            this.mnuHelp.OwnerItem = this.tbHelp;
            this.mnuHelp.Size = new System.Drawing.Size(132, 54);
            // 
            // mnuHelpManual
            // 
            this.mnuHelpManual.Name = "mnuHelpManual";
            this.mnuHelpManual.Size = new System.Drawing.Size(131, 22);
            this.mnuHelpManual.Text = "User Guide";
            this.mnuHelpManual.Click += new System.EventHandler(this.mnuHelpManual_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(128, 6);
            // 
            // mnuHelpAbout
            // 
            this.mnuHelpAbout.Name = "mnuHelpAbout";
            this.mnuHelpAbout.Size = new System.Drawing.Size(131, 22);
            this.mnuHelpAbout.Text = "About...";
            this.mnuHelpAbout.Click += new System.EventHandler(this.mnuHelpAbout_Click);
            // 
            // splitGridScans
            // 
            this.splitGridScans.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitGridScans.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitGridScans.Location = new System.Drawing.Point(6, 28);
            this.splitGridScans.Name = "splitGridScans";
            // 
            // splitGridScans.Panel1
            // 
            this.splitGridScans.Panel1.Controls.Add(this.lblSymbolsCount);
            this.splitGridScans.Panel1.Controls.Add(this.chkAutoChartPreview);
            this.splitGridScans.Panel1.Controls.Add(this.chkChartPreview);
            this.splitGridScans.Panel1.Controls.Add(this.splitGridChart);
            this.splitGridScans.Panel1.Controls.Add(this.cmbScanList);
            this.splitGridScans.Panel1.Controls.Add(this.chkKeepAllSymbols);
            this.splitGridScans.Panel1.Controls.Add(this.btnColapse);
            this.splitGridScans.Panel1.Controls.Add(this.btnExpand);
            this.splitGridScans.Panel1.Controls.Add(this.chkKeepMostRecentEntry);
            // 
            // splitGridScans.Panel2
            // 
            this.splitGridScans.Panel2.Controls.Add(this.panChartGridRowsCols);
            this.splitGridScans.Panel2.Controls.Add(this.chkLiquidOnly);
            this.splitGridScans.Panel2.Controls.Add(this.lblShowScansFor);
            this.splitGridScans.Panel2.Controls.Add(this.cmbScanTimeframe);
            this.splitGridScans.Panel2.Controls.Add(this.tabMain);
            this.splitGridScans.Size = new System.Drawing.Size(1294, 595);
            this.splitGridScans.SplitterDistance = 427;
            this.splitGridScans.TabIndex = 10;
            this.splitGridScans.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitGridScans_SplitterMoved);
            // 
            // lblSymbolsCount
            // 
            this.lblSymbolsCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblSymbolsCount.Location = new System.Drawing.Point(260, 9);
            this.lblSymbolsCount.Name = "lblSymbolsCount";
            this.lblSymbolsCount.Size = new System.Drawing.Size(69, 15);
            this.lblSymbolsCount.TabIndex = 22;
            this.lblSymbolsCount.Text = "0 Stocks";
            this.lblSymbolsCount.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // chkAutoChartPreview
            // 
            this.chkAutoChartPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.chkAutoChartPreview.AutoSize = true;
            this.chkAutoChartPreview.Location = new System.Drawing.Point(211, 576);
            this.chkAutoChartPreview.Name = "chkAutoChartPreview";
            this.chkAutoChartPreview.Size = new System.Drawing.Size(89, 17);
            this.chkAutoChartPreview.TabIndex = 21;
            this.chkAutoChartPreview.Text = "Auto-Preview";
            this.chkAutoChartPreview.UseVisualStyleBackColor = true;
            // 
            // chkChartPreview
            // 
            this.chkChartPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.chkChartPreview.Appearance = System.Windows.Forms.Appearance.Button;
            this.chkChartPreview.Location = new System.Drawing.Point(306, 572);
            this.chkChartPreview.Name = "chkChartPreview";
            this.chkChartPreview.Size = new System.Drawing.Size(118, 23);
            this.chkChartPreview.TabIndex = 19;
            this.chkChartPreview.Text = "Show Chart Preview";
            this.chkChartPreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkChartPreview.UseVisualStyleBackColor = true;
            this.chkChartPreview.CheckedChanged += new System.EventHandler(this.chkChartPreview_CheckedChanged);
            // 
            // splitGridChart
            // 
            this.splitGridChart.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitGridChart.Location = new System.Drawing.Point(8, 32);
            this.splitGridChart.Name = "splitGridChart";
            this.splitGridChart.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitGridChart.Panel1
            // 
            this.splitGridChart.Panel1.Controls.Add(this.tdbSymbols);
            // 
            // splitGridChart.Panel2
            // 
            this.splitGridChart.Panel2.Controls.Add(this.ctlChartPreview);
            this.splitGridChart.Size = new System.Drawing.Size(416, 536);
            this.splitGridChart.SplitterDistance = 294;
            this.splitGridChart.TabIndex = 17;
            this.splitGridChart.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitGridChart_SplitterMoved);
            // 
            // tdbSymbols
            // 
            this.tdbSymbols.AllowColSelect = false;
            this.tdbSymbols.AllowFilter = false;
            this.tdbSymbols.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None;
            this.tdbSymbols.AllowUpdate = false;
            this.tdbSymbols.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tdbSymbols.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.tdbSymbols.CaptionHeight = 17;
            this.tdbSymbols.Cursor = System.Windows.Forms.Cursors.Default;
            this.tdbSymbols.EditDropDown = false;
            this.tdbSymbols.ExtendRightColumn = true;
            this.tdbSymbols.FetchRowStyles = true;
            this.tdbSymbols.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard;
            this.tdbSymbols.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tdbSymbols.GroupByAreaVisible = false;
            this.tdbSymbols.GroupByCaption = "Drag a column header here to group by that column";
            this.tdbSymbols.Images.Add(((System.Drawing.Image)(resources.GetObject("tdbSymbols.Images"))));
            this.tdbSymbols.Location = new System.Drawing.Point(0, -4);
            this.tdbSymbols.MaintainRowCurrency = true;
            this.tdbSymbols.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow;
            this.tdbSymbols.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None;
            this.tdbSymbols.Name = "tdbSymbols";
            this.tdbSymbols.PreviewInfo.Location = new System.Drawing.Point(0, 0);
            this.tdbSymbols.PreviewInfo.Size = new System.Drawing.Size(0, 0);
            this.tdbSymbols.PreviewInfo.ZoomFactor = 75D;
            this.tdbSymbols.PrintInfo.PageSettings = ((System.Drawing.Printing.PageSettings)(resources.GetObject("tdbSymbols.PrintInfo.PageSettings")));
            this.tdbSymbols.RecordSelectors = false;
            this.tdbSymbols.RowDivider.Color = System.Drawing.Color.DarkGray;
            this.tdbSymbols.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.None;
            this.tdbSymbols.RowHeight = 15;
            this.tdbSymbols.Size = new System.Drawing.Size(416, 293);
            this.tdbSymbols.TabIndex = 11;
            this.tdbSymbols.Text = "C1TrueDBGrid1";
            this.tdbSymbols.UseColumnStyles = false;
            this.tdbSymbols.OwnerDrawCell += new C1.Win.C1TrueDBGrid.OwnerDrawCellEventHandler(this.tdbSymbols_OwnerDrawCell);
            this.tdbSymbols.FetchCellStyle += new C1.Win.C1TrueDBGrid.FetchCellStyleEventHandler(this.tdbSymbols_FetchCellStyle);
            this.tdbSymbols.FetchRowStyle += new C1.Win.C1TrueDBGrid.FetchRowStyleEventHandler(this.tdbSymbols_FetchRowStyle);
            this.tdbSymbols.AfterSort += new C1.Win.C1TrueDBGrid.FilterEventHandler(this.tdbSymbols_AfterSort);
            this.tdbSymbols.DoubleClick += new System.EventHandler(this.tdbSymbols_DoubleClick);
            this.tdbSymbols.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tdbSymbols_KeyDown);
            this.tdbSymbols.KeyUp += new System.Windows.Forms.KeyEventHandler(this.tdbSymbols_KeyUp);
            this.tdbSymbols.MouseClick += new System.Windows.Forms.MouseEventHandler(this.tdbSymbols_MouseClick);
            this.tdbSymbols.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tdbSymbols_MouseUp);
            this.tdbSymbols.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.tdbSymbols_PreviewKeyDown);
            this.tdbSymbols.PropBag = resources.GetString("tdbSymbols.PropBag");
            // 
            // ctlChartPreview
            // 
            this.ctlChartPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ctlChartPreview.BackColor = System.Drawing.SystemColors.Control;
            this.ctlChartPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            chart1.Data = null;
            chart1.EntryDate = new System.DateTime(((long)(0)));
            chart1.ExitDate = new System.DateTime(((long)(0)));
            chart1.MaxPrice = 0F;
            chart1.MaxTBO = 0;
            chart1.MaxVolume = 0F;
            chart1.MinPrice = 0F;
            chart1.MinTBO = 0;
            chart1.MinVolume = 0F;
            chart1.NumBarsDisplay = 0;
            chart1.ScanName = null;
            chart1.Selected = false;
            chart1.ShowHeaderTimeInterval = true;
            chart1.ShowTimeframe = false;
            chart1.TradingSessionCloseDate = new System.DateTime(((long)(0)));
            chart1.TradingSessionOpenDate = new System.DateTime(((long)(0)));
            chart1.TradingSessionPrevCloseDate = new System.DateTime(((long)(0)));
            chart1.UserData = null;
            this.ctlChartPreview.Chart = chart1;
            this.ctlChartPreview.Location = new System.Drawing.Point(0, 0);
            this.ctlChartPreview.Name = "ctlChartPreview";
            this.ctlChartPreview.NumBarsDisplay = 0;
            this.ctlChartPreview.ShowHeaderTimeInterval = true;
            this.ctlChartPreview.ShowTimeframe = false;
            this.ctlChartPreview.Size = new System.Drawing.Size(413, 233);
            this.ctlChartPreview.TabIndex = 0;
            // 
            // cmbScanList
            // 
            this.cmbScanList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbScanList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbScanList.FormattingEnabled = true;
            this.cmbScanList.Location = new System.Drawing.Point(6, 5);
            this.cmbScanList.Name = "cmbScanList";
            this.cmbScanList.Size = new System.Drawing.Size(249, 21);
            this.cmbScanList.TabIndex = 14;
            this.cmbScanList.SelectedIndexChanged += new System.EventHandler(this.cmbScanList_SelectedIndexChanged);
            // 
            // chkKeepAllSymbols
            // 
            this.chkKeepAllSymbols.AllowDrop = true;
            this.chkKeepAllSymbols.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkKeepAllSymbols.AutoSize = true;
            this.chkKeepAllSymbols.Location = new System.Drawing.Point(9, 576);
            this.chkKeepAllSymbols.Name = "chkKeepAllSymbols";
            this.chkKeepAllSymbols.Size = new System.Drawing.Size(196, 17);
            this.chkKeepAllSymbols.TabIndex = 13;
            this.chkKeepAllSymbols.Text = "Keep Out-of-Scan Stocks In the List";
            this.chkKeepAllSymbols.UseVisualStyleBackColor = true;
            this.chkKeepAllSymbols.CheckedChanged += new System.EventHandler(this.chkKeepAllSymbols_CheckedChanged);
            // 
            // btnColapse
            // 
            this.btnColapse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnColapse.Location = new System.Drawing.Point(339, 5);
            this.btnColapse.Name = "btnColapse";
            this.btnColapse.Size = new System.Drawing.Size(86, 21);
            this.btnColapse.TabIndex = 12;
            this.btnColapse.Text = "<< Compact";
            this.btnColapse.UseVisualStyleBackColor = true;
            this.btnColapse.Visible = false;
            this.btnColapse.Click += new System.EventHandler(this.btnColapse_Click);
            // 
            // btnExpand
            // 
            this.btnExpand.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExpand.Location = new System.Drawing.Point(338, 5);
            this.btnExpand.Name = "btnExpand";
            this.btnExpand.Size = new System.Drawing.Size(87, 21);
            this.btnExpand.TabIndex = 11;
            this.btnExpand.Text = "Expand >>";
            this.btnExpand.UseVisualStyleBackColor = true;
            this.btnExpand.Click += new System.EventHandler(this.btnExpand_Click);
            // 
            // chkKeepMostRecentEntry
            // 
            this.chkKeepMostRecentEntry.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkKeepMostRecentEntry.AutoSize = true;
            this.chkKeepMostRecentEntry.Location = new System.Drawing.Point(9, 583);
            this.chkKeepMostRecentEntry.Name = "chkKeepMostRecentEntry";
            this.chkKeepMostRecentEntry.Size = new System.Drawing.Size(166, 17);
            this.chkKeepMostRecentEntry.TabIndex = 23;
            this.chkKeepMostRecentEntry.Text = "Keep Most Recent Entry Only";
            this.chkKeepMostRecentEntry.UseVisualStyleBackColor = true;
            this.chkKeepMostRecentEntry.Visible = false;
            this.chkKeepMostRecentEntry.CheckedChanged += new System.EventHandler(this.chkKeepMostRecentEntry_CheckedChanged);
            // 
            // panChartGridRowsCols
            // 
            this.panChartGridRowsCols.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panChartGridRowsCols.Controls.Add(this.lblFirstChartPage);
            this.panChartGridRowsCols.Controls.Add(this.lblNumChartPages);
            this.panChartGridRowsCols.Controls.Add(this.cmdChartPageGoToEnd);
            this.panChartGridRowsCols.Controls.Add(this.cmdChartPageOnePageRight);
            this.panChartGridRowsCols.Controls.Add(this.txtCurrentChartPage);
            this.panChartGridRowsCols.Controls.Add(this.cmdChartPageOnePageLeft);
            this.panChartGridRowsCols.Controls.Add(this.cmdChartPageGoToBegin);
            this.panChartGridRowsCols.Controls.Add(this.lblChartColumns);
            this.panChartGridRowsCols.Controls.Add(this.lblChartRows);
            this.panChartGridRowsCols.Controls.Add(this.numUpDownChartColumns);
            this.panChartGridRowsCols.Controls.Add(this.numUpDownChartRows);
            this.panChartGridRowsCols.Location = new System.Drawing.Point(169, 2);
            this.panChartGridRowsCols.Name = "panChartGridRowsCols";
            this.panChartGridRowsCols.Size = new System.Drawing.Size(693, 24);
            this.panChartGridRowsCols.TabIndex = 11;
            // 
            // lblFirstChartPage
            // 
            this.lblFirstChartPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFirstChartPage.AutoSize = true;
            this.lblFirstChartPage.Location = new System.Drawing.Point(333, 5);
            this.lblFirstChartPage.Name = "lblFirstChartPage";
            this.lblFirstChartPage.Size = new System.Drawing.Size(13, 13);
            this.lblFirstChartPage.TabIndex = 19;
            this.lblFirstChartPage.Text = "0";
            // 
            // lblNumChartPages
            // 
            this.lblNumChartPages.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblNumChartPages.AutoSize = true;
            this.lblNumChartPages.Location = new System.Drawing.Point(505, 5);
            this.lblNumChartPages.Name = "lblNumChartPages";
            this.lblNumChartPages.Size = new System.Drawing.Size(13, 13);
            this.lblNumChartPages.TabIndex = 18;
            this.lblNumChartPages.Text = "0";
            // 
            // cmdChartPageGoToEnd
            // 
            this.cmdChartPageGoToEnd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdChartPageGoToEnd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.cmdChartPageGoToEnd.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.cmdChartPageGoToEnd.FlatAppearance.BorderSize = 0;
            this.cmdChartPageGoToEnd.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.cmdChartPageGoToEnd.ImageIndex = 3;
            this.cmdChartPageGoToEnd.ImageList = this.imgListChartPagesNavigation;
            this.cmdChartPageGoToEnd.Location = new System.Drawing.Point(467, 0);
            this.cmdChartPageGoToEnd.Name = "cmdChartPageGoToEnd";
            this.cmdChartPageGoToEnd.Size = new System.Drawing.Size(26, 22);
            this.cmdChartPageGoToEnd.TabIndex = 17;
            this.cmdChartPageGoToEnd.UseVisualStyleBackColor = true;
            this.cmdChartPageGoToEnd.Click += new System.EventHandler(this.cmdChartPageGoToEnd_Click);
            // 
            // imgListChartPagesNavigation
            // 
            this.imgListChartPagesNavigation.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgListChartPagesNavigation.ImageStream")));
            this.imgListChartPagesNavigation.TransparentColor = System.Drawing.Color.White;
            this.imgListChartPagesNavigation.Images.SetKeyName(0, "GoToBegin.bmp");
            this.imgListChartPagesNavigation.Images.SetKeyName(1, "OneStepLeft.bmp");
            this.imgListChartPagesNavigation.Images.SetKeyName(2, "OneStepRight.bmp");
            this.imgListChartPagesNavigation.Images.SetKeyName(3, "GoToEnd.bmp");
            // 
            // cmdChartPageOnePageRight
            // 
            this.cmdChartPageOnePageRight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdChartPageOnePageRight.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.cmdChartPageOnePageRight.ImageIndex = 2;
            this.cmdChartPageOnePageRight.ImageList = this.imgListChartPagesNavigation;
            this.cmdChartPageOnePageRight.Location = new System.Drawing.Point(442, 0);
            this.cmdChartPageOnePageRight.Name = "cmdChartPageOnePageRight";
            this.cmdChartPageOnePageRight.Size = new System.Drawing.Size(26, 22);
            this.cmdChartPageOnePageRight.TabIndex = 16;
            this.cmdChartPageOnePageRight.UseVisualStyleBackColor = true;
            this.cmdChartPageOnePageRight.Click += new System.EventHandler(this.cmdChartPageOnePageRight_Click);
            // 
            // txtCurrentChartPage
            // 
            this.txtCurrentChartPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCurrentChartPage.Location = new System.Drawing.Point(411, 1);
            this.txtCurrentChartPage.Name = "txtCurrentChartPage";
            this.txtCurrentChartPage.Size = new System.Drawing.Size(29, 20);
            this.txtCurrentChartPage.TabIndex = 15;
            this.txtCurrentChartPage.Text = "0";
            this.txtCurrentChartPage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtCurrentChartPage.TextChanged += new System.EventHandler(this.txtCurrentChartPage_TextChanged);
            // 
            // cmdChartPageOnePageLeft
            // 
            this.cmdChartPageOnePageLeft.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdChartPageOnePageLeft.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.cmdChartPageOnePageLeft.ImageIndex = 1;
            this.cmdChartPageOnePageLeft.ImageList = this.imgListChartPagesNavigation;
            this.cmdChartPageOnePageLeft.Location = new System.Drawing.Point(383, 0);
            this.cmdChartPageOnePageLeft.Name = "cmdChartPageOnePageLeft";
            this.cmdChartPageOnePageLeft.Size = new System.Drawing.Size(26, 22);
            this.cmdChartPageOnePageLeft.TabIndex = 14;
            this.cmdChartPageOnePageLeft.UseVisualStyleBackColor = true;
            this.cmdChartPageOnePageLeft.Click += new System.EventHandler(this.cmdChartPageOnePageLeft_Click);
            // 
            // cmdChartPageGoToBegin
            // 
            this.cmdChartPageGoToBegin.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdChartPageGoToBegin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.cmdChartPageGoToBegin.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.cmdChartPageGoToBegin.FlatAppearance.BorderSize = 0;
            this.cmdChartPageGoToBegin.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.cmdChartPageGoToBegin.ImageIndex = 0;
            this.cmdChartPageGoToBegin.ImageList = this.imgListChartPagesNavigation;
            this.cmdChartPageGoToBegin.Location = new System.Drawing.Point(358, 0);
            this.cmdChartPageGoToBegin.Name = "cmdChartPageGoToBegin";
            this.cmdChartPageGoToBegin.Size = new System.Drawing.Size(26, 22);
            this.cmdChartPageGoToBegin.TabIndex = 13;
            this.cmdChartPageGoToBegin.UseVisualStyleBackColor = true;
            this.cmdChartPageGoToBegin.Click += new System.EventHandler(this.cmdChartPageGoToBegin_Click);
            // 
            // lblChartColumns
            // 
            this.lblChartColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblChartColumns.AutoSize = true;
            this.lblChartColumns.Location = new System.Drawing.Point(603, 4);
            this.lblChartColumns.Name = "lblChartColumns";
            this.lblChartColumns.Size = new System.Drawing.Size(50, 13);
            this.lblChartColumns.TabIndex = 11;
            this.lblChartColumns.Text = "Columns:";
            // 
            // lblChartRows
            // 
            this.lblChartRows.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblChartRows.AutoSize = true;
            this.lblChartRows.Location = new System.Drawing.Point(528, 4);
            this.lblChartRows.Name = "lblChartRows";
            this.lblChartRows.Size = new System.Drawing.Size(37, 13);
            this.lblChartRows.TabIndex = 12;
            this.lblChartRows.Text = "Rows:";
            // 
            // numUpDownChartColumns
            // 
            this.numUpDownChartColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.numUpDownChartColumns.Location = new System.Drawing.Point(655, 1);
            this.numUpDownChartColumns.Maximum = new decimal(new int[] {
            6,
            0,
            0,
            0});
            this.numUpDownChartColumns.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numUpDownChartColumns.Name = "numUpDownChartColumns";
            this.numUpDownChartColumns.Size = new System.Drawing.Size(33, 20);
            this.numUpDownChartColumns.TabIndex = 10;
            this.numUpDownChartColumns.Value = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.numUpDownChartColumns.ValueChanged += new System.EventHandler(this.numUpDownChartColumns_ValueChanged);
            // 
            // numUpDownChartRows
            // 
            this.numUpDownChartRows.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.numUpDownChartRows.Location = new System.Drawing.Point(569, 1);
            this.numUpDownChartRows.Maximum = new decimal(new int[] {
            6,
            0,
            0,
            0});
            this.numUpDownChartRows.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numUpDownChartRows.Name = "numUpDownChartRows";
            this.numUpDownChartRows.Size = new System.Drawing.Size(32, 20);
            this.numUpDownChartRows.TabIndex = 9;
            this.numUpDownChartRows.Value = new decimal(new int[] {
            3,
            0,
            0,
            0});
            this.numUpDownChartRows.ValueChanged += new System.EventHandler(this.numUpDownChartRows_ValueChanged);
            // 
            // chkLiquidOnly
            // 
            this.chkLiquidOnly.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.chkLiquidOnly.AutoSize = true;
            this.chkLiquidOnly.Checked = true;
            this.chkLiquidOnly.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkLiquidOnly.Location = new System.Drawing.Point(447, 7);
            this.chkLiquidOnly.Name = "chkLiquidOnly";
            this.chkLiquidOnly.Size = new System.Drawing.Size(142, 17);
            this.chkLiquidOnly.TabIndex = 18;
            this.chkLiquidOnly.Text = "Scan Liquid Stocks Only";
            this.chkLiquidOnly.UseVisualStyleBackColor = true;
            this.chkLiquidOnly.Visible = false;
            this.chkLiquidOnly.CheckedChanged += new System.EventHandler(this.chkLiquidOnly_CheckedChanged);
            // 
            // lblShowScansFor
            // 
            this.lblShowScansFor.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblShowScansFor.AutoSize = true;
            this.lblShowScansFor.Location = new System.Drawing.Point(628, 8);
            this.lblShowScansFor.Name = "lblShowScansFor";
            this.lblShowScansFor.Size = new System.Drawing.Size(85, 13);
            this.lblShowScansFor.TabIndex = 11;
            this.lblShowScansFor.Text = "Show Scans for:";
            // 
            // cmbScanTimeframe
            // 
            this.cmbScanTimeframe.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbScanTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbScanTimeframe.FormattingEnabled = true;
            this.cmbScanTimeframe.Items.AddRange(new object[] {
            "1 Min"});
            this.cmbScanTimeframe.Location = new System.Drawing.Point(717, 3);
            this.cmbScanTimeframe.Name = "cmbScanTimeframe";
            this.cmbScanTimeframe.Size = new System.Drawing.Size(141, 21);
            this.cmbScanTimeframe.TabIndex = 16;
            this.cmbScanTimeframe.SelectedIndexChanged += new System.EventHandler(this.cmbScanTimeframe_SelectedIndexChanged);
            // 
            // tabMain
            // 
            this.tabMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabMain.Controls.Add(this.tabScans);
            this.tabMain.Controls.Add(this.tabCharts);
            this.tabMain.Controls.Add(this.tabQuickScan);
            this.tabMain.ItemSize = new System.Drawing.Size(42, 21);
            this.tabMain.Location = new System.Drawing.Point(9, 3);
            this.tabMain.Margin = new System.Windows.Forms.Padding(0);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            this.tabMain.Size = new System.Drawing.Size(851, 598);
            this.tabMain.TabIndex = 15;
            this.tabMain.SelectedIndexChanged += new System.EventHandler(this.tabMain_SelectedIndexChanged);
            // 
            // tabScans
            // 
            this.tabScans.BackColor = System.Drawing.Color.Transparent;
            this.tabScans.Controls.Add(this.ctlLanraFen);
            this.tabScans.Location = new System.Drawing.Point(4, 25);
            this.tabScans.Name = "tabScans";
            this.tabScans.Padding = new System.Windows.Forms.Padding(3);
            this.tabScans.Size = new System.Drawing.Size(843, 569);
            this.tabScans.TabIndex = 0;
            this.tabScans.Text = "Scans";
            this.tabScans.UseVisualStyleBackColor = true;
            // 
            // ctlLanraFen
            // 
            this.ctlLanraFen.BackColor = System.Drawing.SystemColors.Control;
            this.ctlLanraFen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlLanraFen.Font = new System.Drawing.Font("Arial Narrow", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ctlLanraFen.Location = new System.Drawing.Point(3, 3);
            this.ctlLanraFen.MinListUpdateInterval = 60;
            this.ctlLanraFen.Name = "ctlLanraFen";
            this.ctlLanraFen.Size = new System.Drawing.Size(837, 563);
            this.ctlLanraFen.TabIndex = 0;
            this.ctlLanraFen.Timeframes = null;
            // 
            // tabCharts
            // 
            this.tabCharts.BackColor = System.Drawing.Color.Transparent;
            this.tabCharts.Location = new System.Drawing.Point(4, 25);
            this.tabCharts.Margin = new System.Windows.Forms.Padding(0);
            this.tabCharts.Name = "tabCharts";
            this.tabCharts.Padding = new System.Windows.Forms.Padding(3);
            this.tabCharts.Size = new System.Drawing.Size(843, 569);
            this.tabCharts.TabIndex = 1;
            this.tabCharts.Text = "Charts";
            this.tabCharts.UseVisualStyleBackColor = true;
            this.tabCharts.Resize += new System.EventHandler(this.tabCharts_Resize);
            // 
            // tabQuickScan
            // 
            this.tabQuickScan.Controls.Add(this.groupBox5);
            this.tabQuickScan.Controls.Add(this.groupBox4);
            this.tabQuickScan.Controls.Add(this.grpBox3);
            this.tabQuickScan.Controls.Add(this.groupBox3);
            this.tabQuickScan.Controls.Add(this.groupBox2);
            this.tabQuickScan.Controls.Add(this.groupBox1);
            this.tabQuickScan.Location = new System.Drawing.Point(4, 25);
            this.tabQuickScan.Name = "tabQuickScan";
            this.tabQuickScan.Size = new System.Drawing.Size(843, 569);
            this.tabQuickScan.TabIndex = 2;
            this.tabQuickScan.Text = "Quick Scan";
            this.tabQuickScan.UseVisualStyleBackColor = true;
            // 
            // groupBox5
            // 
            this.groupBox5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox5.Controls.Add(this.ctlScanCondition5);
            this.groupBox5.Location = new System.Drawing.Point(15, 309);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(825, 53);
            this.groupBox5.TabIndex = 1;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Condition 5";
            // 
            // ctlScanCondition5
            // 
            this.ctlScanCondition5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlScanCondition5.Location = new System.Drawing.Point(3, 16);
            this.ctlScanCondition5.Name = "ctlScanCondition5";
            this.ctlScanCondition5.Size = new System.Drawing.Size(819, 34);
            this.ctlScanCondition5.TabIndex = 0;
            // 
            // groupBox4
            // 
            this.groupBox4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox4.Controls.Add(this.ctlScanCondition4);
            this.groupBox4.Location = new System.Drawing.Point(15, 250);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(825, 53);
            this.groupBox4.TabIndex = 1;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Condition 4";
            // 
            // ctlScanCondition4
            // 
            this.ctlScanCondition4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlScanCondition4.Location = new System.Drawing.Point(3, 16);
            this.ctlScanCondition4.Name = "ctlScanCondition4";
            this.ctlScanCondition4.Size = new System.Drawing.Size(819, 34);
            this.ctlScanCondition4.TabIndex = 0;
            // 
            // grpBox3
            // 
            this.grpBox3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpBox3.Controls.Add(this.ctlScanCondition3);
            this.grpBox3.Location = new System.Drawing.Point(15, 191);
            this.grpBox3.Name = "grpBox3";
            this.grpBox3.Size = new System.Drawing.Size(825, 53);
            this.grpBox3.TabIndex = 1;
            this.grpBox3.TabStop = false;
            this.grpBox3.Text = "Condition 3";
            // 
            // ctlScanCondition3
            // 
            this.ctlScanCondition3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlScanCondition3.Location = new System.Drawing.Point(3, 16);
            this.ctlScanCondition3.Name = "ctlScanCondition3";
            this.ctlScanCondition3.Size = new System.Drawing.Size(819, 34);
            this.ctlScanCondition3.TabIndex = 0;
            // 
            // groupBox3
            // 
            this.groupBox3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox3.Controls.Add(this.ctlScanCondition2);
            this.groupBox3.Location = new System.Drawing.Point(14, 132);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(825, 53);
            this.groupBox3.TabIndex = 1;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Condition 2";
            // 
            // ctlScanCondition2
            // 
            this.ctlScanCondition2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlScanCondition2.Location = new System.Drawing.Point(3, 16);
            this.ctlScanCondition2.Name = "ctlScanCondition2";
            this.ctlScanCondition2.Size = new System.Drawing.Size(819, 34);
            this.ctlScanCondition2.TabIndex = 0;
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox2.Controls.Add(this.ctlScanCondition1);
            this.groupBox2.Location = new System.Drawing.Point(15, 73);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(825, 53);
            this.groupBox2.TabIndex = 1;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Condition 1";
            // 
            // ctlScanCondition1
            // 
            this.ctlScanCondition1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlScanCondition1.Location = new System.Drawing.Point(3, 16);
            this.ctlScanCondition1.Name = "ctlScanCondition1";
            this.ctlScanCondition1.Size = new System.Drawing.Size(819, 34);
            this.ctlScanCondition1.TabIndex = 0;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.cmbSymbolList);
            this.groupBox1.Location = new System.Drawing.Point(15, 9);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(500, 58);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Select Symbol List To Scan";
            // 
            // cmbSymbolList
            // 
            this.cmbSymbolList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbSymbolList.FormattingEnabled = true;
            this.cmbSymbolList.Location = new System.Drawing.Point(9, 23);
            this.cmbSymbolList.Name = "cmbSymbolList";
            this.cmbSymbolList.Size = new System.Drawing.Size(482, 21);
            this.cmbSymbolList.TabIndex = 0;
            // 
            // tmrCheckConnection
            // 
            this.tmrCheckConnection.Interval = 1000;
            this.tmrCheckConnection.Tick += new System.EventHandler(this.tmrCheckConnection_Tick);
            // 
            // mnuGridRightClick
            // 
            this.mnuGridRightClick.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuCopyToClipboard,
            this.copyEntireListToClipboardToolStripMenuItem});
            this.mnuGridRightClick.Name = "mnuGridRightClick";
            this.mnuGridRightClick.ShowImageMargin = false;
            this.mnuGridRightClick.Size = new System.Drawing.Size(215, 48);
            // 
            // mnuCopyToClipboard
            // 
            this.mnuCopyToClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.mnuCopyToClipboard.Name = "mnuCopyToClipboard";
            this.mnuCopyToClipboard.Size = new System.Drawing.Size(214, 22);
            this.mnuCopyToClipboard.Text = "Copy This Symbol To Clipboard";
            this.mnuCopyToClipboard.Click += new System.EventHandler(this.mnuCopyToClipboard_Click);
            // 
            // copyEntireListToClipboardToolStripMenuItem
            // 
            this.copyEntireListToClipboardToolStripMenuItem.Name = "copyEntireListToClipboardToolStripMenuItem";
            this.copyEntireListToClipboardToolStripMenuItem.Size = new System.Drawing.Size(214, 22);
            this.copyEntireListToClipboardToolStripMenuItem.Text = "Copy All Symbols To Clipboard";
            this.copyEntireListToClipboardToolStripMenuItem.Click += new System.EventHandler(this.copyEntireListToClipboardToolStripMenuItem_Click);
            // 
            // imgListToolbar
            // 
            this.imgListToolbar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgListToolbar.ImageStream")));
            this.imgListToolbar.TransparentColor = System.Drawing.Color.White;
            this.imgListToolbar.Images.SetKeyName(0, "Green.bmp");
            this.imgListToolbar.Images.SetKeyName(1, "Red.bmp");
            // 
            // frmLanraFen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1300, 653);
            this.Controls.Add(this.splitGridScans);
            this.Controls.Add(this.tbMain);
            this.Controls.Add(this.statusBar);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmLanraFen";
            this.Text = "CysaTro";
            this.Activated += new System.EventHandler(this.frmLanraFen_Activated);
            this.Deactivate += new System.EventHandler(this.frmLanraFen_Deactivate);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Closing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmLanraFen_FormClosed);
            this.Load += new System.EventHandler(this.FormLoad);
            this.Shown += new System.EventHandler(this.FormShown);
            this.Resize += new System.EventHandler(this.ResizeHandler);
            this.statusBar.ResumeLayout(false);
            this.statusBar.PerformLayout();
            this.tbMain.ResumeLayout(false);
            this.tbMain.PerformLayout();
            this.mnuHelp.ResumeLayout(false);
            this.splitGridScans.Panel1.ResumeLayout(false);
            this.splitGridScans.Panel1.PerformLayout();
            this.splitGridScans.Panel2.ResumeLayout(false);
            this.splitGridScans.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitGridScans)).EndInit();
            this.splitGridScans.ResumeLayout(false);
            this.splitGridChart.Panel1.ResumeLayout(false);
            this.splitGridChart.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitGridChart)).EndInit();
            this.splitGridChart.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tdbSymbols)).EndInit();
            this.panChartGridRowsCols.ResumeLayout(false);
            this.panChartGridRowsCols.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownChartColumns)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownChartRows)).EndInit();
            this.tabMain.ResumeLayout(false);
            this.tabScans.ResumeLayout(false);
            this.tabQuickScan.ResumeLayout(false);
            this.groupBox5.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.grpBox3.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.mnuGridRightClick.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

		#endregion
	}
}
