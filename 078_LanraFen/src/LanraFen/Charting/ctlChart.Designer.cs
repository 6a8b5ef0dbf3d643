namespace LanraFen.Charting
{
    partial class ctlChart
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (this.m_chart != null)
            {
                this.m_chart.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmbTimeframe = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // cmbTimeframe
            // 
            this.cmbTimeframe.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbTimeframe.FormattingEnabled = true;
            this.cmbTimeframe.ItemHeight = 13;
            this.cmbTimeframe.Items.AddRange(new object[] {
            "Daily",
            "1 Min",
            "5 Min"});
            this.cmbTimeframe.Location = new System.Drawing.Point(0, 0);
            this.cmbTimeframe.Name = "cmbTimeframe";
            this.cmbTimeframe.Size = new System.Drawing.Size(53, 21);
            this.cmbTimeframe.TabIndex = 0;
            this.cmbTimeframe.Visible = false;
            this.cmbTimeframe.SelectedIndexChanged += new System.EventHandler(this.cmbTimeframe_SelectedIndexChanged);
            // 
            // ctlChart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Controls.Add(this.cmbTimeframe);
            this.Name = "ctlChart";
            this.Size = new System.Drawing.Size(271, 248);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.ctlChart_Paint);
            this.Resize += new System.EventHandler(this.ctlChart_Resize);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ComboBox cmbTimeframe;
    }
}
