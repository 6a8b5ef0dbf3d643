using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace RenveDor
{
    partial class ctlQuickScan : System.Windows.Forms.UserControl
    {
        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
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
            this.cmbIndicator1 = new System.Windows.Forms.ComboBox();
            this.cmbOperator = new System.Windows.Forms.ComboBox();
            this.button1 = new System.Windows.Forms.Button();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.txtFormula1 = new System.Windows.Forms.TextBox();
            this.cmbIndicator2 = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.numBarsBack1 = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.numBarsBack2 = new System.Windows.Forms.NumericUpDown();
            this.txtFormula2 = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.numBarsBack1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBarsBack2)).BeginInit();
            this.SuspendLayout();
            // 
            // cmbIndicator1
            // 
            this.cmbIndicator1.FormattingEnabled = true;
            this.cmbIndicator1.Location = new System.Drawing.Point(49, 3);
            this.cmbIndicator1.Name = "cmbIndicator1";
            this.cmbIndicator1.Size = new System.Drawing.Size(160, 21);
            this.cmbIndicator1.TabIndex = 0;
            this.cmbIndicator1.SelectedIndexChanged += new System.EventHandler(this.cmdIndicator_SelectedIndexChanged);
            // 
            // cmbOperator
            // 
            this.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbOperator.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbOperator.FormattingEnabled = true;
            this.cmbOperator.Items.AddRange(new object[] {
            ">",
            "<",
            "=",
            ">=",
            "<="});
            this.cmbOperator.Location = new System.Drawing.Point(404, 3);
            this.cmbOperator.Name = "cmbOperator";
            this.cmbOperator.Size = new System.Drawing.Size(32, 21);
            this.cmbOperator.TabIndex = 1;
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(777, 3);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(49, 22);
            this.button1.TabIndex = 3;
            this.button1.Text = "Clear";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // checkBox1
            // 
            this.checkBox1.AutoSize = true;
            this.checkBox1.Location = new System.Drawing.Point(3, 7);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(45, 17);
            this.checkBox1.TabIndex = 4;
            this.checkBox1.Text = "Use";
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // txtFormula1
            // 
            this.txtFormula1.Location = new System.Drawing.Point(211, 4);
            this.txtFormula1.Name = "txtFormula1";
            this.txtFormula1.Size = new System.Drawing.Size(94, 20);
            this.txtFormula1.TabIndex = 2;
            // 
            // cmbIndicator2
            // 
            this.cmbIndicator2.FormattingEnabled = true;
            this.cmbIndicator2.Location = new System.Drawing.Point(439, 3);
            this.cmbIndicator2.Name = "cmbIndicator2";
            this.cmbIndicator2.Size = new System.Drawing.Size(160, 21);
            this.cmbIndicator2.TabIndex = 0;
            this.cmbIndicator2.SelectedIndexChanged += new System.EventHandler(this.cmdIndicator_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(346, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(56, 13);
            this.label1.TabIndex = 5;
            this.label1.Text = "Bars Back";
            // 
            // numBarsBack1
            // 
            this.numBarsBack1.Location = new System.Drawing.Point(311, 4);
            this.numBarsBack1.Name = "numBarsBack1";
            this.numBarsBack1.Size = new System.Drawing.Size(37, 20);
            this.numBarsBack1.TabIndex = 6;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(721, 7);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(56, 13);
            this.label2.TabIndex = 5;
            this.label2.Text = "Bars Back";
            // 
            // numBarsBack2
            // 
            this.numBarsBack2.Location = new System.Drawing.Point(686, 4);
            this.numBarsBack2.Name = "numBarsBack2";
            this.numBarsBack2.Size = new System.Drawing.Size(37, 20);
            this.numBarsBack2.TabIndex = 6;
            // 
            // txtFormula2
            // 
            this.txtFormula2.Location = new System.Drawing.Point(600, 4);
            this.txtFormula2.Name = "txtFormula2";
            this.txtFormula2.Size = new System.Drawing.Size(84, 20);
            this.txtFormula2.TabIndex = 2;
            // 
            // ctlQuickScan
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.numBarsBack2);
            this.Controls.Add(this.numBarsBack1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.checkBox1);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.txtFormula2);
            this.Controls.Add(this.txtFormula1);
            this.Controls.Add(this.cmbOperator);
            this.Controls.Add(this.cmbIndicator2);
            this.Controls.Add(this.cmbIndicator1);
            this.Name = "ctlQuickScan";
            this.Size = new System.Drawing.Size(829, 28);
            this.Load += new System.EventHandler(this.ctlQuickScan_Load);
            ((System.ComponentModel.ISupportInitialize)(this.numBarsBack1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBarsBack2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.Windows.Forms.ComboBox cmbIndicator1;
        private System.Windows.Forms.ComboBox cmbOperator;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.CheckBox checkBox1;
        private System.Windows.Forms.TextBox txtFormula1;
        private System.Windows.Forms.ComboBox cmbIndicator2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.NumericUpDown numBarsBack1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.NumericUpDown numBarsBack2;
        private System.Windows.Forms.TextBox txtFormula2;
    }
}
